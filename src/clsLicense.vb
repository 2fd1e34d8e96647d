''' <summary>
''' Holds licence details as plain settable values. It performs no validation or expiry check
''' itself, so any rules about these values are applied by whoever fills or reads it.
''' </summary>
Public Class clsLicense
    Private _Email As String
    ''' <summary>
    ''' Until a value is assigned, this holds Date.MinValue, the default for an unset Date field.
    ''' </summary>
    Private _ValidTo As Date
    Private _CustomerName As String
    Private _City As String
    ''' <summary>
    ''' Stored as free text, so any comparison against a product version is string based and happens
    ''' outside this class.
    ''' </summary>
    Private _Version As String
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(value As String)
            _Email = value
        End Set
    End Property
    Public Property ValidTo() As Date
        Get
            Return _ValidTo
        End Get
        Set(value As Date)
            _ValidTo = value
        End Set
    End Property
    Public Property CustomerName() As String
        Get
            Return _CustomerName
        End Get
        Set(value As String)
            _CustomerName = value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(value As String)
            _City = value
        End Set
    End Property
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

End Class
