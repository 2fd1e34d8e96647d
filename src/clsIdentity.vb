''' <summary>
''' Class to save information to be a part of a License 
''' </summary>
''' <remarks>
''' created 20240323
''' </remarks>
Public Class clsIdentity
    ''' <summary>
    ''' Every property reads and writes its backing field directly, with no checks, so values are
    ''' stored exactly as given.
    ''' </summary>
    Private _IdentityType As String
    Private _EmailAddress As String
    ''' <summary>
    ''' With no constructor declared, IsSignInName and IsCurrent start as False and the string
    ''' fields as Nothing until a caller sets them; nothing in the class ties the five values to one
    ''' another.
    ''' </summary>
    Private _IsSignInName As Boolean
    Private _SubKey As String
    Private _IsCurrent As Boolean
    Public Property IdentityType As String
        Get
            Return _IdentityType
        End Get
        Set(value As String)
            _IdentityType = value
        End Set
    End Property

    Public Property EmailAddress As String
        Get
            Return _EmailAddress
        End Get
        Set(value As String)
            _EmailAddress = value
        End Set
    End Property

    Public Property IsSignInName As Boolean
        Get
            Return _IsSignInName
        End Get
        Set(value As Boolean)
            _IsSignInName = value
        End Set
    End Property

    Public Property SubKey As String
        Get
            Return _SubKey
        End Get
        Set(value As String)
            _SubKey = value
        End Set
    End Property

    Public Property IsCurrent As Boolean
        Get
            Return _IsCurrent
        End Get
        Set(value As Boolean)
            _IsCurrent = value
        End Set
    End Property


End Class
