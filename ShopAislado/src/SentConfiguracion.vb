Namespace Global.SentConfiguracion
    Public Class Configuracion
        Private ser As New BD.ABD

        'Fila de configuracion de la empresa; la conexion se cierra con el lector
        Public Function BuscarConfiguracion(ByVal EmpCodigo As Long) As SqlClient.SqlDataReader
            Dim cmd As New SqlClient.SqlCommand("SELECT * FROM CONFIGURACION WHERE CODEMPRESA = @EmpCodigo", ser.Abrir())
            cmd.Parameters.AddWithValue("@EmpCodigo", EmpCodigo)
            Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
        End Function
    End Class
End Namespace
