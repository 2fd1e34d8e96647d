' Stand-in for the OLE automation type library (stdole): no COM here. IPictureDisp is the picture type
' a ribbon's getImage callback returns.

Namespace stdole

    Public Interface IPictureDisp
        ReadOnly Property Handle As Integer
        ReadOnly Property hPal As Integer
        ReadOnly Property Type As Short
        ReadOnly Property Width As Integer
        ReadOnly Property Height As Integer
    End Interface

End Namespace
