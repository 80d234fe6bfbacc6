''' <summary>
''' Holds the code chosen in a BuscarProducto search, through ResultadoBusqueda.
''' </summary>
Public Class parametros
    Public CodBuscar As Long
End Class
