'Muestra una imagen con sus titulos y textos; Cargar elige otro archivo de imagen
Public Class Imagen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the picture shown; cmdCargar replaces it with the file just chosen.
    ''' </summary>
    Public direccionImagen As String
    ''' <summary>
    ''' Both pickers are 12-pixel squares with hidden text, one in each opposite corner; their
    ''' colors are the two ends of the background gradient.
    ''' </summary>
    Friend WithEvents TopLeftColor As New LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents BottomRightColor As New LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents Label1 As New Label
    Friend WithEvents Label2 As New Label
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents TextBox2 As New TextBox
    Friend WithEvents PictureBox1 As New PictureBox
    Friend WithEvents cmdCargar As New Button
    Friend WithEvents cmdAceptar As New Button

    Public Sub New()
        MyBase.New()
        TopLeftColor.SetBounds(0, 0, 12, 12)
        TopLeftColor.TextDisplayed = False
        BottomRightColor.SetBounds(408, 388, 12, 12)
        BottomRightColor.TextDisplayed = False
        Label1.SetBounds(16, 16, 388, 20)
        ' Transparent labels let the gradient show behind their text.
        Label1.BackColor = Color.Transparent
        TextBox1.SetBounds(16, 40, 388, 20)
        Label2.SetBounds(16, 68, 388, 20)
        Label2.BackColor = Color.Transparent
        TextBox2.SetBounds(16, 92, 388, 20)
        PictureBox1.SetBounds(16, 120, 388, 220)
        ' Zoom scales the image to fit the box while keeping its proportions.
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.BorderStyle = BorderStyle.FixedSingle
        cmdCargar.SetBounds(16, 352, 120, 28)
        cmdCargar.Text = "Cargar imagen"
        cmdAceptar.SetBounds(284, 352, 120, 28)
        cmdAceptar.Text = "Aceptar"
        ' With a DialogResult of OK, Aceptar closes the dialog when it is shown modally, without
        ' any click handler.
        cmdAceptar.DialogResult = DialogResult.OK
        Controls.AddRange(New Control() {TopLeftColor, BottomRightColor, Label1, TextBox1, Label2, TextBox2, PictureBox1, cmdCargar, cmdAceptar})
        AcceptButton = cmdAceptar
        ClientSize = New Size(420, 400)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub cmdCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCargar.Click
        Using Dialogo As New OpenFileDialog
            Dialogo.Filter = "Imagenes|*.bmp;*.gif;*.jpg;*.jpeg;*.png|Todos|*.*"
            If Dialogo.ShowDialog(Me) = DialogResult.OK Then
                ' If FromFile throws, the next line does not run and direccionImagen keeps its
                ' earlier path.
                PictureBox1.Image = Image.FromFile(Dialogo.FileName)
                direccionImagen = Dialogo.FileName
            End If
        End Using
    End Sub

    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' Refresh repaints at once, so OnPaintBackground redraws the gradient with the new corner
        ' color.
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' ForwardDiagonal blends from the top-left color to the bottom-right color across the
        ' whole client area, matching where the two pickers sit.
        Using Brocha As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(Brocha, Me.ClientRectangle)
        End Using
    End Sub
End Class
