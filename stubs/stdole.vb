' Stand-in for the OLE automation type library (stdole): no COM here. IPictureDisp is the picture type
' a ribbon's getImage callback returns.

Namespace stdole

    Public Interface IPictureDisp
        ReadOnly Property Type As Short
    End Interface

End Namespace
