'Visor de informes: una grilla con las filas del informe
Public Class VerInformes
    Inherits System.Windows.Forms.Form

    Friend WithEvents dgInforme As New DataGrid

    Public Sub New()
        MyBase.New()
        dgInforme.Dock = DockStyle.Fill
        dgInforme.ReadOnly = True
        Controls.Add(dgInforme)
        ClientSize = New Size(700, 450)
        Text = "Informes"
    End Sub
End Class
