Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Inherits AxHost only to reach its protected shared conversions between .NET images and the COM
''' IPictureDisp type. The private constructor keeps the class from being instantiated.
''' </summary>
Class clsPictureConverter
    Inherits AxHost

    Private Sub New()
        MyBase.New(String.Empty)
    End Sub

    Public Shared Function ImageToPictureDisp(ByVal image As Image) As stdole.IPictureDisp
        Return GetIPictureDispFromPicture(image)
    End Function

    Public Shared Function IconToPictureDisp(ByVal icon As Icon) As stdole.IPictureDisp
        ' The icon is first turned into a Bitmap, because the conversion takes an Image.
        Return ImageToPictureDisp(icon.ToBitmap())
    End Function

    Public Shared Function PictureDispToImage(ByVal picture As stdole.IPictureDisp) As Image
        Return GetPictureFromIPicture(picture)
    End Function
End Class
