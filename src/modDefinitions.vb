''' <summary>
''' Module members are visible across the namespace. These public fields hold the licence state that
''' every form and ribbon callback reads and writes, with no locking.
''' </summary>
Module modDefinitions

    ''' <summary>
    ''' pIsLicenseValid starts True. pLicenseState has no initializer, so it starts at 0, which
    ''' matches no enLicenseState member until something assigns it.
    ''' </summary>
    Public pIsLicenseValid As Boolean = True
    Public pLicenseState As enLicenseState
    Public pLicenseInfo As String
    Public pIsUserLicense As Boolean = False
    Public pLicenseeName As String
    Public pLicenseeCity As String
    Public pLicenseVersion As String
    Public pLicenseErrorMessage As String
    Public pCheckedItem As String
    Public pIsLicenseBaseEmail As Boolean
    Public pIsLicenseBaseSid As Boolean
    Public pRegisteredEmailAddress As String
    Public pMustLicenseBeChecked As Boolean

    ''' <summary>
    ''' Members start at 1, so the default 0 of an unassigned field matches none of them.
    ''' </summary>
    Public Enum enLicenseBaseType
        Hardwarecode = 1
        Email = 2
        Sid = 3
    End Enum

    Public Enum enLicenseState
        Demo = 1
        Valid = 2
        NotValid = 3
    End Enum

    Public Enum enOverwriteFile
        SkipFile = 1
        OverwriteFile = 2
        CreateNewFileName = 3
    End Enum

    ' Define license constants

    ' Developer
    Public Const pcDeveloper As String = "ZalraRen"

    ' Application
    Public Const pcApplication As String = "SerienbriefPDF"

    ' License
    Public Const pcLicenseValidating As Boolean = True
    Public Const pcLicenseVersion As Integer = 100
    ''' <summary>
    ''' There is one licence file name for each enLicenseBaseType: hardware, email and SID.
    ''' </summary>
    Public Const pcLicenseFileHardware As String = "SELVEVIK_Lizenz.xml"
    Public Const pcLicenseFileEmail As String = "SELVEVIK_Lizenz_Email.xml"
    Public Const pcLicenseFileSid As String = "SELVEVIK_Lizenz_Sid.xml"

    ' Product Code
    Public Const pcProductCode As String = "P"

    ' SQL-Server Azure
    Public Const pcSqlServer As String = "sql1.lizenzen.example"
    Public Const pcSqlDatabase As String = "Lizenzen"
    Public Const pcSqlUser As String = "SbpReader"

    ' Demo version
    Public Const pcMaxFilesDemoVersion As Integer = 10

    ' Registry for user
    Public Const pcRegistryKey As String = "Software\ZalraRen\SerienbriefPdf"
    ''' <summary>
    ''' Value names stored under pcRegistryKey. That key is a relative path, so the hive is chosen
    ''' wherever it is opened.
    ''' </summary>
    Public Const pcRegKeyEmailAdresse As String = "EmailAddress"
    Public Const pcRegKeyLizenznehmer As String = "Lizenznehmer"
    Public Const pcRegKeyOrt As String = "Ort"
    Public Const pcRegKeyNextCheck As String = "NextCheck"
    Public Const pcManufacturer As String = "ZalraRen"
    Public Const pcNextCheckInDays As Integer = 7

End Module
