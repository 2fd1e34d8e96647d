''' <summary>
''' Holds a hardware code together with a license code as two plain strings; the constructor sets
''' both, either property can replace its value later, and no value is checked or normalised.
''' </summary>
Public Class clsHwCode
    Private _HardwareCode As String
    Private _LicenseCode As String

    Public Property HardwareCode As String
        Get
            Return _HardwareCode
        End Get
        Set(value As String)
            _HardwareCode = value
        End Set
    End Property

    Public Property LicenseCode As String
        Get
            Return _LicenseCode
        End Get
        Set(value As String)
            _LicenseCode = value
        End Set
    End Property

    Public Sub New(HardwareCode As String, LicenseCode As String)
        ' initialize this class
        _HardwareCode = HardwareCode
        _LicenseCode = LicenseCode
    End Sub

End Class
