' Stand-in for VB's GetObject (Microsoft.VisualBasic.Interaction.GetObject), which Mono can't
' answer (no COM running object table). Code in any namespace finds this global module before the
' imported Interaction module. It returns the running Outlook stand-in for "Outlook.Application"
' (running when SERIENBRIEFPDF_OUTLOOK_ACCOUNT is set); everything else goes to the VB runtime's
' GetObject, which throws ("Cannot create ActiveX component.") when nothing is running.
Public Module GetObjectStandIn

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If String.IsNullOrEmpty(PathName) AndAlso
            String.Equals([Class], "Outlook.Application", StringComparison.OrdinalIgnoreCase) Then
            Dim running As Microsoft.Office.Interop.Outlook.Application = Microsoft.Office.Interop.Outlook.Application.GetRunning()
            If running IsNot Nothing Then
                Return running
            End If
        End If
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function

End Module
