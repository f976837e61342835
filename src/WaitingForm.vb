''' <summary>
''' Modeless progress box shown while a long loop runs on the UI thread; the loop pumps messages
''' and stops when Cancel becomes True.
''' </summary>
Public Class WaitingForm
    ''' <summary>
    ''' Set by the form's own Cancel button; never reset.
    ''' </summary>
    Public Property Cancel As Boolean

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Cancel = True
    End Sub
End Class
