Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' The start of the add-in. Word creates it, hands in its Application and runs the startup, which
''' checks the licence before any form reads pLicenseState; Word then asks it for the ribbon.
''' </summary>
Public Class ThisAddIn

    Public Property Application As Word.Application

    Public Sub New()
        Globals.ThisAddIn = Me
    End Sub

    Public Sub ThisAddIn_Startup()
        clsFunctions.CheckLicenseAsync()
    End Sub

    Public Sub ThisAddIn_Shutdown()
    End Sub

    Public Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
        Return New Ribbon
    End Function

End Class

''' <summary>
''' Gives every class the add-in that Word started, as Globals.ThisAddIn.
''' </summary>
Public NotInheritable Class Globals
    Public Shared Property ThisAddIn As ThisAddIn
End Class
