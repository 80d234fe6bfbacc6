/*
 * Builds the SQL Server connection string once from the XML file beside the assembly and hands
 * opened connections to callers, who give them back through Cerrar.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Xml;

namespace BD
{
	// Abre y cierra las conexiones a la base; el servidor sale de IpMaquina en ElriVo.xml
	public class ABD
	{
		private static string cadena;

		public SqlConnection Abrir()
		{
			// The string is read on first use and kept in a static field, so later edits to
			// ElriVo.xml are not seen by this process.
			SqlConnection cnn = new SqlConnection(cadena ?? (cadena = Cadena()));
			cnn.Open();
			return cnn;
		}

		public void Cerrar(ref SqlConnection cnn)
		{
			if (cnn != null && cnn.State != ConnectionState.Closed)
			{
				cnn.Close();
			}
		}

		private static string Cadena()
		{
			string servidor = "";
			XmlDocument xml = new XmlDocument();
			xml.XmlResolver = null;
			xml.Load(Path.Combine(Path.GetDirectoryName(typeof(ABD).Assembly.Location), "ElriVo.xml"));
			foreach (XmlNode nodo in xml["configuration"]["Usuario"])
			{
				// If several add entries carry that key, the last one wins; with none, the server
				// part stays empty.
				if (nodo.Name == "add" && nodo.Attributes["key"].Value == "IpMaquina")
				{
					servidor = nodo.Attributes["value"].Value;
				}
			}
			return "Data Source=" + servidor + ";Initial Catalog=ElriVo;User ID=sa;Password=ElriVo";
		}
	}
}
