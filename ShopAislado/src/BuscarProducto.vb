'Busqueda sobre Principal.NombretablaBus: lista clave, numero y descripcion de la empresa, filtrados por lo escrito
Public Class BuscarProducto
    Inherits System.Windows.Forms.Form

    Public sentencia_where As String = ""
    ''' <summary>
    ''' Receives the CODIGO of the chosen row in Elegir; MdBuscador reads it after ShowDialog
    ''' returns OK.
    ''' </summary>
    Public ResultadoBusqueda As New parametros
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents dgResultado As New DataGridView

    Public Sub New()
        MyBase.New()
        TextBox1.SetBounds(8, 8, 484, 20)
        TextBox1.CharacterCasing = CharacterCasing.Upper
        dgResultado.SetBounds(8, 36, 484, 300)
        dgResultado.ReadOnly = True
        dgResultado.AllowUserToAddRows = False
        dgResultado.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgResultado.MultiSelect = False
        Controls.AddRange(New Control() {TextBox1, dgResultado})
        ClientSize = New Size(500, 344)
        StartPosition = FormStartPosition.CenterScreen
        ' KeyPreview lets the form's KeyDown see Enter and Escape while TextBox1 or the grid has
        ' focus.
        KeyPreview = True
    End Sub

    Private Sub BuscarProducto_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Cargar()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        Cargar()
    End Sub

    Public Sub Cargar()
        Dim sql As String = "SELECT " & Principal.CodigoBus & " AS CODIGO, " & Principal.NumCodigoBus & " AS NUMERO, " & Principal.DescripcionBus & " AS DESCRIPCION FROM " & Principal.NombretablaBus & " WHERE "
        ' A non-empty condition is followed directly by @EmpCodigo, so it has to end where the
        ' company value belongs, for example with CODEMPRESA =.
        sql &= IIf(sentencia_where = "", "1 = 1", sentencia_where & " @EmpCodigo")
        ' One @texto pattern is matched against both the number column and the uppercased
        ' description; ORDER BY 3 sorts by DESCRIPCION.
        sql &= " AND (" & Principal.NumCodigoBus & " LIKE @texto OR UPPER(" & Principal.DescripcionBus & ") LIKE @texto) ORDER BY 3"
        Dim ser As New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        Try
            Dim da As New SqlClient.SqlDataAdapter(sql, cnn)
            da.SelectCommand.Parameters.AddWithValue("@EmpCodigo", Principal.EmpCodigo)
            ' The % on both sides makes a substring match; an empty box gives %%, which lists
            ' every row.
            da.SelectCommand.Parameters.AddWithValue("@texto", "%" & TextBox1.Text.Trim & "%")
            Dim dt As New DataTable
            da.Fill(dt)
            dgResultado.DataSource = dt
        Finally
            ser.Cerrar(cnn)
        End Try
    End Sub

    Public Sub Elegir()
        ' With no row to choose, DialogResult stays unset and the dialog stays open.
        If dgResultado.CurrentRow Is Nothing Then Exit Sub
        Dim fila As DataRowView = dgResultado.CurrentRow.DataBoundItem
        ResultadoBusqueda.CodBuscar = fila("CODIGO")
        MdBuscador.Campo_numero_tablas = RTrim(fila("NUMERO").ToString)
        MdBuscador.Campo_descripcion_tablas = fila("DESCRIPCION").ToString
        DialogResult = DialogResult.OK
    End Sub

    Private Sub dgResultado_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgResultado.CellDoubleClick
        Elegir()
    End Sub

    Private Sub BuscarProducto_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Elegir()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape sets Cancel, which closes the dialog; MdBuscador then leaves
            ' Campo_clave_tablas at 0.
            DialogResult = DialogResult.Cancel
        End If
    End Sub
End Class
