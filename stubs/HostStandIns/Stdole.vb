' Stand-in for stdole's IPictureDisp, with a managed picture that holds an Image.
Namespace Global.stdole

    Public Interface IPictureDisp
    End Interface

    ''' <summary>Stand-in only: an IPictureDisp holding a System.Drawing.Image.</summary>
    Public Class StdPicture
        Implements IPictureDisp

        Private ReadOnly mImage As System.Drawing.Image

        Public Sub New(image As System.Drawing.Image)
            mImage = image
        End Sub

        Public ReadOnly Property Image As System.Drawing.Image
            Get
                Return mImage
            End Get
        End Property
    End Class

End Namespace
