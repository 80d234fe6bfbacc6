'Alta de producto: codigo de barra y descripcion; al guardar, TextBox1.Tag queda con su CODPRODUCTO
Public Class Producto
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents TextBox2 As New TextBox
    Friend WithEvents cmdGuardar As New Button

    Public Sub New()
        MyBase.New()
        Dim Label1 As New Label With {.Text = "Codigo", .Location = New Point(16, 19), .AutoSize = True}
        Dim Label2 As New Label With {.Text = "Descripcion", .Location = New Point(16, 51), .AutoSize = True}
        TextBox1.SetBounds(100, 16, 200, 20)
        ' The barcode is capped at 25 typed characters.
        TextBox1.MaxLength = 25
        TextBox1.CharacterCasing = CharacterCasing.Upper
        TextBox2.SetBounds(100, 48, 300, 20)
        TextBox2.CharacterCasing = CharacterCasing.Upper
        cmdGuardar.SetBounds(324, 84, 76, 26)
        cmdGuardar.Text = "Guardar"
        Controls.AddRange(New Control() {Label1, TextBox1, Label2, TextBox2, cmdGuardar})
        ClientSize = New Size(420, 124)
        StartPosition = FormStartPosition.CenterScreen
        Text = "Producto"
    End Sub

    Private Sub cmdGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGuardar.Click
        ' Either field left blank stops the save before any connection is opened.
        If TextBox1.Text.Trim = "" Or TextBox2.Text.Trim = "" Then
            MsgBox("Ingrese el codigo y la descripcion", MsgBoxStyle.Exclamation, "Producto")
            Exit Sub
        End If
        Dim ser As New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        Try
            ' The new code is one above the highest CODPRODUCTO in the whole table, or 1 when the
            ' table is empty; with 101 and 102 present it is 103.
            Dim Codigo As Long = New SqlClient.SqlCommand("SELECT ISNULL(MAX(CODPRODUCTO), 0) + 1 FROM PRODUCTOS", cnn).ExecuteScalar()
            ' The company code in @empresa fills both CODEMPRESA and TAL_CODEMPRESA.
            Dim cmd As New SqlClient.SqlCommand("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO, TAL_CODEMPRESA) VALUES (@codigo, @empresa, @barra, @descripcion, @empresa)", cnn)
            cmd.Parameters.AddWithValue("@codigo", Codigo)
            cmd.Parameters.AddWithValue("@empresa", Principal.EmpCodigo)
            cmd.Parameters.AddWithValue("@barra", TextBox1.Text.Trim)
            cmd.Parameters.AddWithValue("@descripcion", TextBox2.Text.Trim)
            cmd.ExecuteNonQuery()
            ' The caller reads the new code back from TextBox1.Tag, which is set only after the
            ' insert succeeds.
            TextBox1.Tag = Codigo
        Finally
            ser.Cerrar(cnn)
        End Try
        ' When the opener has set Tag to 5, as the labels screen's + key does in the tests, the
        ' form closes after saving; any other Tag keeps it open.
        If Me.Tag = 5 Then Me.Close()
    End Sub
End Class
