''' <summary>
''' Plain data holder with no logic; all three properties start at their type defaults.
''' </summary>
Public Class clsMailmergeField
    Public Property FieldName As String
    Public Property CaptionSerienmail As String
    Public Property ApplyFieldToSerienmail As Boolean

End Class
