' Stand-in for the online licence register that clsCheckLicense.GetCustomer posts {"email": ...} to.
' A small HttpListener on 127.0.0.1 (a free port, one per process) that always refuses: every
' request gets 404 with a short message that the address is not registered. The host points the
' add-in at it through the environment variable SERIENBRIEFPDF_LICENSE_URL (set it to Start()).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class LicenseRegisterStandIn

    Private Const _cPath As String = "/api/GetLicenseVersionSerienbriefPdf"
    Private Const _cMessage As String = "Not registered: this e-mail address is not in the licence register."

    Private Shared ReadOnly _lock As New Object
    Private Shared _listener As HttpListener
    Private Shared _address As String

    ''' <summary>
    ''' Starts the listener (once per process) and returns the address to post to, e.g.
    ''' http://127.0.0.1:PORT/api/GetLicenseVersionSerienbriefPdf. A second call returns the same address.
    ''' </summary>
    Public Shared Function Start() As String
        SyncLock _lock
            If _listener Is Nothing Then
                Dim listener As New HttpListener
                Dim port As Integer = GetFreePort()
                listener.Prefixes.Add("http://127.0.0.1:" & port.ToString() & "/")
                listener.Start()
                _listener = listener
                _address = "http://127.0.0.1:" & port.ToString() & _cPath
                Dim worker As New Thread(Sub() Serve(listener))
                worker.IsBackground = True
                worker.Start()
            End If
            Return _address
        End SyncLock
    End Function

    Public Shared Sub [Stop]()
        SyncLock _lock
            If _listener IsNot Nothing Then
                _listener.Close()
                _listener = Nothing
                _address = Nothing
            End If
        End SyncLock
    End Sub

    Private Shared Function GetFreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    Private Shared Sub Serve(Listener As HttpListener)
        Do While Listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = Listener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                Using reader As New StreamReader(context.Request.InputStream)
                    reader.ReadToEnd()
                End Using
                Dim body() As Byte = Encoding.UTF8.GetBytes(_cMessage)
                context.Response.StatusCode = 404
                context.Response.ContentType = "text/plain; charset=utf-8"
                context.Response.ContentLength64 = body.Length
                context.Response.OutputStream.Write(body, 0, body.Length)
                context.Response.Close()
            Catch ex As Exception
            End Try
        Loop
    End Sub

End Class
