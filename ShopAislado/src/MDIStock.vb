''' <summary>
''' Main stock window with an Etiquetas menu whose only item opens a new ImpresionNueva as an MDI
''' child on every click.
''' </summary>
Public Class MDIStock
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuImpresionNueva As New ToolStripMenuItem("Impresión de Código de Barra")

    Public Sub New()
        MyBase.New()
        Dim Menu As New MenuStrip
        Dim mnuEtiquetas As New ToolStripMenuItem("Etiquetas")
        mnuEtiquetas.DropDownItems.Add(mnuImpresionNueva)
        Menu.Items.Add(mnuEtiquetas)
        Controls.Add(Menu)
        MainMenuStrip = Menu
        ClientSize = New Size(900, 560)
        StartPosition = FormStartPosition.CenterScreen
        WindowState = FormWindowState.Maximized
    End Sub

    Private Sub mnuImpresionNueva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImpresionNueva.Click
        Dim f As New ImpresionNueva
        ' The creator must set IsMdiContainer to True, as the test does, because MdiParent only
        ' accepts a container form.
        f.MdiParent = Me
        f.Show()
    End Sub
End Class
