using System;
using System.Data.SqlClient;
using System.IO;
using BD;

namespace Funcion
{
	public class Funcion
	{
		private ABD ser = new ABD();

		// Primer valor de <campo> en <tabla> donde <campoWhere> = valor, para la empresa; 0 si no hay
		public long Validar_Tabla(string campo, string tabla, string campoWhere, string valor, long empCodigo)
		{
			object valorLeido = Leer("SELECT " + campo + " FROM " + tabla + " WHERE " + campoWhere + " = @valor AND CODEMPRESA = @emp", valor, empCodigo, null);
			return valorLeido == null || valorLeido == DBNull.Value ? 0 : Convert.ToInt64(valorLeido);
		}

		// RTRIM(<campo>) de la primera fila, leído por su nombre DESCRIPCION, sin espacios; null si no hay
		public string Descripcion_Tabla(string campo, string tabla, string campoWhere, string valor, long empCodigo)
		{
			object valorLeido = Leer("SELECT RTRIM(" + campo + ") AS DESCRIPCION FROM " + tabla + " WHERE " + campoWhere + " = @valor AND CODEMPRESA = @emp", valor, empCodigo, "DESCRIPCION");
			return valorLeido == null || valorLeido == DBNull.Value ? null : valorLeido.ToString().Trim();
		}

		private object Leer(string sql, string valor, long empCodigo, string columna)
		{
			SqlConnection cnn = ser.Abrir();
			try
			{
				SqlCommand cmd = new SqlCommand(sql, cnn);
				cmd.Parameters.AddWithValue("@valor", (object)valor ?? DBNull.Value);
				cmd.Parameters.AddWithValue("@emp", empCodigo);
				using (SqlDataReader dar = cmd.ExecuteReader())
				{
					return dar.Read() ? (columna == null ? dar.GetValue(0) : dar[columna]) : null;
				}
			}
			finally
			{
				ser.Cerrar(ref cnn);
			}
		}
	}

	public class Cadenas
	{
		public string Reemplazar(string texto, string buscar, string nuevo)
		{
			return texto.Replace(buscar, nuevo);
		}
	}

	public class Sistema
	{
		// Carpeta de la aplicación; con separador al final si se pide
		public string AppPath(bool conSeparador)
		{
			string carpeta = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
			return conSeparador ? carpeta + Path.DirectorySeparatorChar : carpeta;
		}
	}
}
