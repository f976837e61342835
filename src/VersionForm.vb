''' <summary>
''' Shows the product name, its version and its icon.
''' </summary>
Public Class VersionForm
    Public Sub New()
        InitializeComponent()
        Me.Text = My.Resources.Const_ProductName
        Me.picIcon.Image = My.Resources.FCC.ToBitmap()
        Me.lblProductName.Text = My.Resources.Const_ProductName
        Me.lblVersion.Text = "Version " & GetVersionInfo()
    End Sub
End Class
