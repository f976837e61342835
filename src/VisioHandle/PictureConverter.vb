Namespace VisioHandle
    ''' <summary>
    ''' Turns icons and images into the picture objects that the ribbon's loadImage callback returns.
    ''' </summary>
    Friend Class PictureConverter
        Public Shared Function IconToPictureDisp(ByVal ico As Icon) As stdole.IPictureDisp
            Return ImageToPictureDisp(ico.ToBitmap())
        End Function

        Public Shared Function ImageToPictureDisp(ByVal img As Image) As stdole.IPictureDisp
            Return New stdole.StdPicture(img)
        End Function
    End Class
End Namespace
