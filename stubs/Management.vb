' Stand-in for WMI (System.Management): Mono's System.Management throws NotImplementedException.
' Answers the WQL queries the project makes from this machine:
'   Win32_NetworkAdapter   - System.Net.NetworkInformation; every non-loopback adapter with a MAC
'                            counts as physical (the machine has only virtual adapters).
'   Win32_Processor        - /proc/cpuinfo; ProcessorId is CPUID leaf 1 (EDX then EAX, as WMI gives
'                            it) rebuilt from the flags, family, model and stepping; Nothing without them.
'   Win32_OperatingSystem  - /etc/os-release (PRETTY_NAME) and Environment.
' Form: SELECT * | Prop[, Prop] FROM Class [WHERE Prop=Value [AND Prop=Value]].
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions

Namespace System.Management

    Public Class ManagementException
        Inherits SystemException

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub

    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly _queryString As String

        Public Sub New(queryString As String)
            _queryString = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim m As Match = Regex.Match(_queryString,
                "^\s*SELECT\s+(?<props>.+?)\s+FROM\s+(?<class>\w+)(\s+WHERE\s+(?<where>.+?))?\s*$",
                RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then
                Throw New ManagementException("Invalid query")
            End If

            Dim instances As List(Of Dictionary(Of String, Object))
            ' Only these three classes are answered, while WMI serves every class of the namespace
            ' and would not throw for, say, Win32_BIOS.
            Select Case m.Groups("class").Value.ToLowerInvariant()
                Case "win32_networkadapter"
                    instances = GetNetworkAdapters()
                Case "win32_processor"
                    instances = GetProcessors()
                Case "win32_operatingsystem"
                    instances = GetOperatingSystems()
                Case Else
                    Throw New ManagementException("Invalid class")
            End Select

            Dim result As New List(Of ManagementBaseObject)
            For Each instance As Dictionary(Of String, Object) In instances
                If m.Groups("where").Success AndAlso Not IsMatch(instance, m.Groups("where").Value) Then
                    Continue For
                End If
                Dim props As String = m.Groups("props").Value.Trim()
                If props = "*" Then
                    result.Add(New ManagementObject(instance))
                Else
                    Dim selected As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For Each name As String In props.Split(","c)
                        Dim wanted As String = name.Trim()
                        Dim key As String = instance.Keys.FirstOrDefault(
                            Function(k) String.Equals(k, wanted, StringComparison.OrdinalIgnoreCase))
                        If key Is Nothing Then
                            Throw New ManagementException("Invalid query")
                        End If
                        selected(key) = instance(key)
                    Next
                    result.Add(New ManagementObject(selected))
                End If
            Next
            Return New ManagementObjectCollection(result)
        End Function

        Private Shared Function IsMatch(Instance As Dictionary(Of String, Object), Where As String) As Boolean
            ' Only Prop=Value conditions joined by AND are understood, so OR, LIKE, <> and a
            ' quoted value that contains an equals sign, which WMI accepts, throw or misread here.
            For Each condition As String In Regex.Split(Where, "\s+AND\s+", RegexOptions.IgnoreCase)
                Dim parts() As String = condition.Split("="c)
                If parts.Length <> 2 OrElse Not Instance.ContainsKey(parts(0).Trim()) Then
                    Throw New ManagementException("Invalid query")
                End If
                Dim value As Object = Instance(parts(0).Trim())
                Dim wanted As String = parts(1).Trim().Trim("'"c, """"c)
                If value Is Nothing OrElse Not String.Equals(value.ToString(), wanted, StringComparison.OrdinalIgnoreCase) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Private Shared Function GetNetworkAdapters() As List(Of Dictionary(Of String, Object))
            Dim result As New List(Of Dictionary(Of String, Object))
            For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                If adapter.NetworkInterfaceType = NetworkInterfaceType.Loopback Then
                    Continue For
                End If
                Dim bytes() As Byte = adapter.GetPhysicalAddress().GetAddressBytes()
                Dim mac As String = Nothing
                If bytes.Length > 0 AndAlso bytes.Any(Function(b) b <> 0) Then
                    mac = String.Join(":", bytes.Select(Function(b) b.ToString("X2")))
                End If
                Dim instance As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' An adapter has only these three properties, while Win32_NetworkAdapter has many
                ' more, so a query that names another one throws Invalid query here.
                instance("Name") = adapter.Name
                instance("MACAddress") = mac
                instance("PhysicalAdapter") = (mac IsNot Nothing)
                result.Add(instance)
            Next
            Return result
        End Function

        Private Shared Function GetProcessors() As List(Of Dictionary(Of String, Object))
            ' One instance per physical processor (socket), as WMI gives it.
            Dim result As New List(Of Dictionary(Of String, Object))
            Dim sockets As New List(Of String)
            Dim blocks() As String = {}
            If File.Exists("/proc/cpuinfo") Then
                blocks = Regex.Split(File.ReadAllText("/proc/cpuinfo"), "\n\s*\n")
            End If
            For Each block As String In blocks
                Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line As String In block.Split(ControlChars.Lf)
                    Dim i As Integer = line.IndexOf(":"c)
                    If i > 0 Then
                        fields(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
                    End If
                Next
                If Not fields.ContainsKey("processor") Then
                    Continue For
                End If
                Dim socket As String = If(fields.ContainsKey("physical id"), fields("physical id"), "0")
                If sockets.Contains(socket) Then
                    Continue For
                End If
                sockets.Add(socket)
                Dim instance As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' Only DeviceID, Name and ProcessorId are filled, so other Win32_Processor
                ' properties such as NumberOfCores are absent and throw when asked for, unlike
                ' WMI.
                instance("DeviceID") = "CPU" & (sockets.Count - 1).ToString()
                instance("Name") = If(fields.ContainsKey("model name"), fields("model name"), Nothing)
                instance("ProcessorId") = GetProcessorId(fields)
                result.Add(instance)
            Next
            Return result
        End Function

        Private Shared Function GetProcessorId(Fields As Dictionary(Of String, String)) As String
            ' Linux lists CPUID leaf 1 EDX bits in this order (cpufeatures.h, word 0); "" is a reserved bit.
            Dim edxFlags() As String = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
                "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse",
                "sse2", "ss", "ht", "tm", "ia64", "pbe"}
            Dim family, model, stepping As Integer
            If Not Fields.ContainsKey("flags") OrElse
                Not Fields.ContainsKey("cpu family") OrElse Not Integer.TryParse(Fields("cpu family"), family) OrElse
                Not Fields.ContainsKey("model") OrElse Not Integer.TryParse(Fields("model"), model) OrElse
                Not Fields.ContainsKey("stepping") OrElse Not Integer.TryParse(Fields("stepping"), stepping) Then
                Return Nothing
            End If
            Dim flags As New HashSet(Of String)(Fields("flags").Split(" "c))
            Dim edx As UInteger = 0
            For bit As Integer = 0 To 31
                If edxFlags(bit) <> "" AndAlso flags.Contains(edxFlags(bit)) Then
                    edx = edx Or (1UI << bit)
                End If
            Next
            Dim baseFamily As Integer = Math.Min(family, 15)
            Dim extFamily As Integer = family - baseFamily
            Dim isIntel As Boolean = Fields.ContainsKey("vendor_id") AndAlso Fields("vendor_id") = "GenuineIntel"
            Dim extModel As Integer = 0
            If baseFamily = 15 OrElse (isIntel AndAlso baseFamily = 6) Then
                extModel = model >> 4
            End If
            Dim eax As UInteger = CUInt((stepping And &HF) Or ((model And &HF) << 4) Or (baseFamily << 8) Or
                (extModel << 16) Or (extFamily << 20))
            Return edx.ToString("X8") & eax.ToString("X8")
        End Function

        Private Shared Function GetOperatingSystems() As List(Of Dictionary(Of String, Object))
            Dim caption As String = Nothing
            If File.Exists("/etc/os-release") Then
                For Each line As String In File.ReadAllLines("/etc/os-release")
                    If line.StartsWith("PRETTY_NAME=") Then
                        caption = line.Substring("PRETTY_NAME=".Length).Trim(""""c, "'"c)
                    End If
                Next
            End If
            If String.IsNullOrEmpty(caption) Then
                caption = Environment.OSVersion.VersionString
            End If
            Dim instance As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            ' Only these five properties exist, and Version and BuildNumber come from
            ' Environment.OSVersion of the running system rather than from a Windows version.
            instance("Caption") = caption
            instance("CSName") = Environment.MachineName
            instance("Version") = Environment.OSVersion.Version.ToString()
            instance("BuildNumber") = Environment.OSVersion.Version.Build.ToString()
            instance("OSArchitecture") = If(Environment.Is64BitOperatingSystem, "64-bit", "32-bit")
            Return New List(Of Dictionary(Of String, Object)) From {instance}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly _items As List(Of ManagementBaseObject)

        Friend Sub New(Items As List(Of ManagementBaseObject))
            _items = Items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class ManagementBaseObject
        Implements IDisposable

        Private ReadOnly _properties As PropertyDataCollection

        Friend Sub New(Values As Dictionary(Of String, Object))
            _properties = New PropertyDataCollection(Values)
        End Sub

        Public ReadOnly Property Properties As PropertyDataCollection
            Get
                Return _properties
            End Get
        End Property

        ''' <summary>An unknown property name throws ManagementException "Not found", as WMI does.</summary>
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return _properties(propertyName).Value
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject

        Friend Sub New(Values As Dictionary(Of String, Object))
            MyBase.New(Values)
        End Sub

    End Class

    Public Class PropertyDataCollection
        Implements IEnumerable

        Private ReadOnly _items As New List(Of PropertyData)

        Friend Sub New(Values As Dictionary(Of String, Object))
            For Each pair As KeyValuePair(Of String, Object) In Values
                _items.Add(New PropertyData(pair.Key, pair.Value))
            Next
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As PropertyData
            Get
                For Each p As PropertyData In _items
                    If String.Equals(p.Name, propertyName, StringComparison.OrdinalIgnoreCase) Then
                        Return p
                    End If
                Next
                Throw New ManagementException("Not found")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

    Public Class PropertyData

        Friend Sub New(Name As String, Value As Object)
            Me.Name = Name
            Me.Value = Value
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object

    End Class

End Namespace
