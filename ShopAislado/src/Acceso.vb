''' <summary>
''' Login dialog that checks the typed user name and password against the USUARIO table with a
''' parameterized query. On a match it copies the row's code, name, level and password into fields
''' of Principal, sets Principal.Entrar to 1 and closes. On no match it warns, clears the password
''' and returns focus to the user name. Closing the dialog any other way while Entrar is still 0
''' ends the whole program through the FormClosed handler.
''' </summary>
Public Class Acceso
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents TextBox2 As New TextBox
    Friend WithEvents cmdAceptar As New Button
    Friend WithEvents cmdCancelar As New Button

    Public Sub New()
        MyBase.New()
        Dim Label1 As New Label With {.Text = "Usuario", .Location = New Point(16, 19), .AutoSize = True}
        Dim Label2 As New Label With {.Text = "Contraseña", .Location = New Point(16, 51), .AutoSize = True}
        TextBox1.SetBounds(100, 16, 160, 20)
        ' Typed letters become capitals, so a user who types admin is looked up as ADMIN.
        TextBox1.CharacterCasing = CharacterCasing.Upper
        TextBox2.SetBounds(100, 48, 160, 20)
        TextBox2.PasswordChar = "*"c
        cmdAceptar.SetBounds(100, 84, 76, 26)
        cmdAceptar.Text = "Aceptar"
        cmdCancelar.SetBounds(184, 84, 76, 26)
        cmdCancelar.Text = "Cancelar"
        Controls.AddRange(New Control() {Label1, TextBox1, Label2, TextBox2, cmdAceptar, cmdCancelar})
        ' Enter triggers Aceptar and Escape triggers Cancelar.
        AcceptButton = cmdAceptar
        CancelButton = cmdCancelar
        ClientSize = New Size(280, 124)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Text = "Acceso"
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Dim ser As New BD.ABD
        ' The Finally releases this connection on a match, on no match, and when the query throws.
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        Try
            Dim cmd As New SqlClient.SqlCommand("SELECT CODUSUARIO, DESUSUARIO, NIVEL, CLAVE FROM USUARIO WHERE DESUSUARIO = @usuario AND CLAVE = @clave", cnn)
            cmd.Parameters.AddWithValue("@usuario", TextBox1.Text.Trim)
            cmd.Parameters.AddWithValue("@clave", TextBox2.Text)
            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
            If dr.Read Then
                Principal.UsuCodigoAcceso = dr("CODUSUARIO")
                ' RTrim removes the trailing blanks a fixed-width column pads the name with.
                Principal.UsuDescripcionAcceso = RTrim(dr("DESUSUARIO"))
                Principal.UsuNivelAcceso = dr("NIVEL")
                Principal.UsuPasswordAcceso = dr("CLAVE")
                ' Entrar is set before Me.Close, so the FormClosed handler sees 1 and does not end
                ' the program.
                Principal.Entrar = 1
                dr.Close()
                Me.Close()
            Else
                dr.Close()
                MsgBox("Usuario o contraseña incorrectos", MsgBoxStyle.Exclamation, "Acceso")
                TextBox2.Text = ""
                TextBox1.Focus()
            End If
        Finally
            ser.Cerrar(cnn)
        End Try
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub

    'Cancelar o cerrar sin haber entrado termina el programa
    Private Sub Acceso_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Principal.Entrar = 0 Then End
    End Sub
End Class
