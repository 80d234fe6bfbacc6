''' <summary>
''' Opens BuscarProducto modally over the given table. The column and table names go into Principal
''' for its query, and the condition and title go onto the form. After OK the chosen code lands in
''' Campo_clave_tablas, while Elegir fills the number and description fields itself.
''' </summary>
Module MdBuscador
    'Lo elegido en la ultima busqueda; 0 si no se eligio nada
    Public Campo_clave_tablas As Long
    Public Campo_numero_tablas As String
    Public Campo_descripcion_tablas As String

    Public Sub Buscar_Tabla_Ultimo(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal titulo As String, ByVal condicion As String, ByVal ParamArray otros() As String)
        Dim f As New BuscarProducto
        Campo_clave_tablas = 0
        Principal.CodigoBus = nombre_campo_codigo
        Principal.NumCodigoBus = nombre_campo_numcodigo
        Principal.DescripcionBus = nombre_campo_descripcion
        Principal.NombretablaBus = nombre_tabla
        f.sentencia_where = condicion
        f.Text = titulo
        If f.ShowDialog() = DialogResult.OK Then
            Campo_clave_tablas = f.ResultadoBusqueda.CodBuscar
        End If
        ' Forms shown with ShowDialog are not disposed on close, so Dispose is called here.
        f.Dispose()
    End Sub
End Module
