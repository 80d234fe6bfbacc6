/*
 * Fills report DataSets from a schema file whose Detalle and Cabecera tables hold generic Campo
 * and Numero columns. The two Inf methods read the file, open a connection through ABD, run one
 * SQL string, copy each reader row into a Detalle row and then add a single Cabecera row of header
 * values. ImpEtiqueta builds the same tables from an in-memory DataTable without the database. The
 * query text, command, reader and connection sit in instance fields that every call overwrites, so
 * one instance must not run two reports at once. An error while reading rows is shown in a message
 * box, and the partly filled DataSet is still returned.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlClient;
using BD;
using System.Xml.XPath;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace TalnoTec
{
	public partial class Informes
	{
		private string sql;
		SqlDataReader dar;
		private ABD ser = new ABD();
		SqlConnection cnn;
		SqlConnection cnn2;
		SqlDataReader dar2;
		Funcion.Funcion sentfuncion1 = new Funcion.Funcion();
		SqlCommand cmd;
		long Orden;
        
		/// <summary>
		/// Lists every product location of company EmpCodigo across all branches, one Detalle row
		/// per PRODUCTOSUCURSAL row, and puts the row count in the header.
		/// </summary>
		public DataSet InfUbicacionProducto(string Direccion, long EmpCodigo, string EmpDescripcion, long SucCodigo, string SucDescripcion )
		{
			DataRow dr;
			long NumReg = 0;
			DataSet resultado = new DataSet();
			// If this file defines no Cabecera table, Tables["Cabecera"] is null. The access after
			// the loop then throws inside the inner try, which turns the exception into one
			// message box.
			resultado.ReadXml(Direccion);
			cnn = ser.Abrir();
			this.sql = "";
			// RTRIM strips the padding from text columns, and CONVERT style 103 writes FECGRA as
			// dd/mm/yyyy. So 'REMERA ' and 2026-03-15 arrive as 'REMERA' and '15/03/2026'.
			// EmpCodigo is a long, so only digits enter the text.
			sql = sql + "SELECT P.CODIGOBARRA AS CODIGOBARRA, S.NUMSUCURSAL AS NUMSUCURSAL, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(PS.UBICACION) AS UBICACION, CONVERT(VARCHAR(10),PS.FECGRA, 103) AS FECGRA FROM PRODUCTOS P, SUCURSAL S, PRODUCTOSUCURSAL PS WHERE PS.CODPRODUCTO = P.CODPRODUCTO AND PS.CODSUCURSAL = S.CODSUCURSAL AND P.CODEMPRESA = "+ EmpCodigo.ToString();
			// This try has no catch, so a failing ExecuteReader reaches the caller once the
			// finally has closed the connection.
			try
			{
				cmd = new SqlCommand(this.sql,cnn);
				dar = cmd.ExecuteReader();
				
				try
				{
					while(dar.Read())
					{
						dr = resultado.Tables["Detalle"].NewRow();
						dr["Campo1"] = dar["CODIGOBARRA"];
						dr["Campo2"] = dar["DESPRODUCTO"];
						dr["Campo3"] = dar["NUMSUCURSAL"];
						dr["Campo4"] = dar["DESSUCURSAL"];
						dr["Campo5"] = dar["UBICACION"];
						dr["Campo6"] = dar["FECGRA"];
						resultado.Tables["Detalle"].Rows.Add(dr);
						NumReg++;
					}
					// The header row is added after the loop so that Numero1 can hold the row
					// count. With no matching rows, the header row is still added and Numero1 is
					// 0.
					dr = resultado.Tables["Cabecera"].NewRow();
					dr["Campo1"] = EmpDescripcion;
					dr["Numero1"] = NumReg;
					resultado.Tables["Cabecera"].Rows.Add(dr);
				}
				catch(Exception er)
				{
					Interaction.MsgBox("Error\r\n" + er.Message, MsgBoxStyle.OkOnly, null);
				}
				finally
				{
					dar.Close();
					ser.Cerrar(ref cnn);
					ser.Cerrar(ref cnn);
				}
			}
			finally{ ser.Cerrar(ref cnn); }
			return resultado;
		}
		/// <summary>
		/// Lists the sales of company EmpCodigo whose ESTADO is 0 and whose TIPOVENTA lies between
		/// DTipoDeVta and HTipoDeVta, one Detalle row per sale. Amounts are in the sale's own
		/// currency or converted to the report currency. The Desde, Hasta and description strings
		/// only fill the header.
		/// </summary>
		public DataSet InfVentasporVendedor(string Direccion, long EmpCodigo, string EmpDescripcion, long codMoneda, string MonedaInforme, string DesMonedaInforme, string CotizacionMonedaInf, string DesdeSucursal, string HastaSucursal, string DesdeNumero, string HastaNumero, string DesdeVendedor, string HastaVendedor, string DesdeMoneda, string HastaMoneda, string DesdeComprobante, string HastaComprobante, string DesdeFecha, string HastaFecha, string DesSuc1, string DesSuc2, string DesVendedor1, string DesVendedor2, string DesComprobante1, string DesComprobante2, string DesMoneda1, string DesMoneda2, int DTipoDeVta, int HTipoDeVta, string condiciones, string Orden, string Ascendente, string OrdenDelInfor, int canDecimales)
		{
			DataSet resultado = new DataSet();
			DataRow dr;
			resultado.Dispose();
			resultado.ReadXml(Direccion);
			cnn = ser.Abrir();
            			// Joining VENTASDETALLE gives one row per detail line, and GROUP BY
            			// V.CODVENTA folds them back into one row per sale. MAX returns the sale's
            			// header values, which are equal on all its lines. SUM adds quantity times
            			// last cost, counting a null cost as 0. Each INFORME column is the same
            			// amount times COTIZACION1. Profit leaves out IVA: exenta + gravada −
            			// discount − cost. Example: gravada 1000, IVA 100 and cost 2 × 300 give a
            			// total of 1100, a profit of 400 and a percentage of 400 × 100 / 1000 =
            			// 40.
            			this.sql = " SELECT MAX((RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE))) AS CLIENTE, MAX(RTRIM(CL.NUMCLIENTE)) AS NUMCLIENTE, MAX(RTRIM(V.NUMVENTA)) AS NUMFACTURA, MAX(RTRIM(TC.NUMTIPOCOMPRO)) AS NUMCOMPROBANTE, MAX(RTRIM(TC.DESCOMPROBANTE)) AS TIPOCOMPROBANTE, MAX(V.PORCENTAJEDESCUENTO) AS PORCENTAJEDESCUENTO, MAX(RTRIM(VN.NUMVENDEDOR)) AS NUMVENDEDOR, MAX(RTRIM(VN.DESVENDEDOR)) AS VENDEDOR, MAX(RTRIM(M.NUMMONEDA))AS MONEDA, MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS SUCURSAL, MAX(V.CODMONEDA) AS CODMONEDA, MAX(CONVERT(VARCHAR(10),V.FECHAVENTA,103)) AS FECHAVENTA, MAX(V.TOTALEXENTA) AS TOTALEXENTA, MAX(V.TOTALEXENTA * V.COTIZACION1) AS TOTALEXENTAINFORME, MAX(V.TOTALGRAVADA) AS TOTALGRAVADAS, MAX(V.TOTALGRAVADA * V.COTIZACION1) AS TOTALGRAVADASINFORME, MAX(V.TOTALIVA) AS TOTALIVA, MAX(V.TOTALIVA * V.COTIZACION1) AS TOTALIVAINFORME, SUM(VD.CANTIDADVENTA * ISNULL(VD.COSTOULTIMO, 0)) AS TOTALCOSTO, SUM(VD.CANTIDADVENTA * ISNULL(VD.COSTOULTIMO, 0) * V.COTIZACION1) AS TOTALCOSTOINFORME, MAX(V.TOTALDESCUENTO) AS IMPORTEDESCUENTO, MAX(V.TOTALDESCUENTO * V.COTIZACION1) AS IMPORTEDESCUENTOINFORME, MAX(V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) AS IMPORTETOTALFACTURA, MAX((V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) * V.COTIZACION1) AS IMPORTETOTALFACTURAINFORME, (MAX(V.TOTALEXENTA + V.TOTALGRAVADA - V.TOTALDESCUENTO) - SUM(VD.CANTIDADVENTA * ISNULL(VD.COSTOULTIMO, 0)))  AS IMPORTEUTILIDAD, (MAX((V.TOTALEXENTA + V.TOTALGRAVADA - V.TOTALDESCUENTO) * V.COTIZACION1) - SUM(VD.CANTIDADVENTA * ISNULL(VD.COSTOULTIMO, 0) * V.COTIZACION1))  AS IMPORTEUTILIDADINFORME, (MAX((V.TOTALEXENTA + V.TOTALGRAVADA - V.TOTALDESCUENTO) * V.COTIZACION1) - SUM(VD.CANTIDADVENTA * ISNULL(VD.COSTOULTIMO, 0) * V.COTIZACION1)) * 100 / MAX((V.TOTALEXENTA + V.TOTALGRAVADA - V.TOTALDESCUENTO) * V.COTIZACION1) AS PORCENTAJEUTILIDAD FROM VENTAS V, CLIENTES CL, TIPOCOMPROBANTE TC, VENDEDOR VN, SUCURSAL S, VENTASDETALLE VD, MONEDA M WHERE V.CODCLIENTE = CL.CODCLIENTE AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODVENDEDOR = VN.CODVENDEDOR AND V.CODSUCURSAL = S.CODSUCURSAL AND V.CODVENTA = VD.CODVENTA AND V.CODMONEDA = M.CODMONEDA AND V.CODEMPRESA = " +EmpCodigo+ " AND V.ESTADO = 0 AND V.TIPOVENTA BETWEEN "+DTipoDeVta +" AND "+ HTipoDeVta+" ";
			// condiciones, Orden and Ascendente are pasted in as SQL text, so each must be a
			// complete fragment, such as "AND ...", " ORDER BY NUMFACTURA" and " ASC". Empty
			// strings add no filter and leave the row order to the server.
			this.sql = this.sql + condiciones + " GROUP BY V.CODVENTA " + Orden + Ascendente;
            
			

			try
			{
				cmd = new SqlCommand(this.sql,cnn);
                // Allows the query up to 600 seconds instead of the SqlCommand default of 30.
                cmd.CommandTimeout = 600;
				dar = cmd.ExecuteReader();
				
				try
				{
					while(dar.Read())
					{
						dr = resultado.Tables["Detalle"].NewRow();
						dr["Campo1"] = dar["NUMSUCURSAL"];
						dr["Campo2"] = dar["NUMVENDEDOR"];
						dr["Campo3"] = dar["FECHAVENTA"];
						dr["Campo4"] = dar["VENDEDOR"];
						dr["Campo5"] = dar["NUMCOMPROBANTE"];
						dr["Campo9"] = dar["MONEDA"];
						dr["Campo6"] = dar["NUMFACTURA"];
						dr["Campo7"] = dar["SUCURSAL"];
						dr["Campo8"] = dar["CLIENTE"];
						// A sale already in the report currency keeps its stored amounts.
						// Otherwise the amount already multiplied by the sale's own rate is
						// divided by CotizacionMonedaInf, which is parsed with the current
						// culture, and rounded to canDecimales. For example, 1100 at rate 1,
						// reported at rate 7000 with 2 decimals, gives 1100 / 7000 = 0.157… →
						// 0.16.
						if (codMoneda == Convert.ToDouble(dar["CODMONEDA"]))
						{
							dr["Numero1"] = dar["TOTALEXENTA"];
							dr["Numero2"] = dar["TOTALGRAVADAS"];
							dr["Numero3"] = dar["TOTALIVA"];
							dr["Numero4"] = dar["IMPORTETOTALFACTURA"];
							dr["Numero5"] = dar["IMPORTEUTILIDAD"];
							dr["Numero8"] = dar["TOTALCOSTO"];
							dr["Numero9"] = dar["IMPORTEDESCUENTO"];
						}
						else
						{
							dr["Numero1"] = Math.Round(Convert.ToDouble(dar["TOTALEXENTAINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);
							dr["Numero2"] = Math.Round(Convert.ToDouble(dar["TOTALGRAVADASINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);
							dr["Numero3"] = Math.Round(Convert.ToDouble(dar["TOTALIVAINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);
							dr["Numero4"] = Math.Round(Convert.ToDouble(dar["IMPORTETOTALFACTURAINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);
							dr["Numero5"] = Math.Round(Convert.ToDouble(dar["IMPORTEUTILIDADINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);
							dr["Numero8"] = Math.Round(Convert.ToDouble(dar["TOTALCOSTOINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);
							dr["Numero9"] = Math.Round(Convert.ToDouble(dar["IMPORTEDESCUENTOINFORME"]) / Convert.ToDouble(CotizacionMonedaInf), canDecimales);							
						}
						// Both percentages are ratios of amounts in one currency, so they are
						// copied unconverted in either branch.
						dr["Numero6"] = dar["PORCENTAJEUTILIDAD"];
						dr["Numero7"] = dar["PORCENTAJEDESCUENTO"];	
						resultado.Tables["Detalle"].Rows.Add(dr);
					}
					dr = resultado.Tables["Cabecera"].NewRow();
					dr["Campo1"] = EmpDescripcion;
					// Each range bound is shown as its code and description with trailing spaces
					// removed, so '01' and 'CENTRO' give '01 CENTRO'. Empty bounds give a single
					// space.
					dr["Campo2"] = Strings.RTrim(DesdeSucursal) + " " + Strings.RTrim(DesSuc1);
					dr["Campo3"] = Strings.RTrim(HastaSucursal) + " " + Strings.RTrim(DesSuc2);
					dr["Campo4"] = DesdeNumero;
					dr["Campo5"] = HastaNumero;
					dr["Campo11"] = Strings.RTrim(DesdeVendedor) + " " + Strings.RTrim(DesVendedor1);
					dr["Campo12"] = Strings.RTrim(HastaVendedor) + " " + Strings.RTrim(DesVendedor2);
					dr["Campo6"] = Strings.RTrim(DesdeComprobante) + " " + Strings.RTrim(DesComprobante1);
					dr["Campo7"] = Strings.RTrim(HastaComprobante) + " " + Strings.RTrim(DesComprobante2);
					dr["Campo8"] = DesdeFecha;
					dr["Campo15"] = HastaFecha;
					dr["Campo9"] = MonedaInforme + " " + DesMonedaInforme;	
					dr["Campo10"] = OrdenDelInfor;
					dr["Campo13"] = Strings.RTrim(DesdeMoneda) + " " + Strings.RTrim(DesMoneda1);
					dr["Campo14"] = Strings.RTrim(HastaMoneda) + " " + Strings.RTrim(DesMoneda2);
					resultado.Tables["Cabecera"].Rows.Add(dr);
				}
				catch(Exception er)
				{
					Interaction.MsgBox("Error\r\n" + er.Message, MsgBoxStyle.OkOnly, null);
				}
				finally
				{
					dar.Close();
					ser.Cerrar(ref cnn);
					ser.Cerrar(ref cnn);
				}
			}
			catch(Exception er)
			{
				// This catch is reached when ExecuteReader fails, and the DataSet then comes back
				// with no Detalle or Cabecera rows.
				Interaction.MsgBox("Error\r\n" + er.Message, MsgBoxStyle.OkOnly, null);
				ser.Cerrar(ref cnn);
			}
			return resultado;
		}
		/// <summary>
		/// Builds label rows without the database. Each line of detalle is repeated Cantidad times,
		/// so quantities 2 and 1 give three Detalle rows, and 0 or a negative count gives none.
		/// Cantidad goes through Conversions.ToLong, so text such as "2" works. The schema path is
		/// the last argument here, and nothing is caught, so any error reaches the caller.
		/// </summary>
		public DataSet ImpEtiqueta(DataTable detalle, string telefono, string direccion)
		{
			DataRow dr;
			DataSet resultado = new DataSet();
			resultado.ReadXml(direccion);
			foreach (DataRow linea in detalle.Rows)
			{
				for (long x = 1; x <= Conversions.ToLong(linea["Cantidad"]); x++)
				{
					dr = resultado.Tables["Detalle"].NewRow();
					dr["Campo1"] = linea["Codigo"];
					dr["Campo2"] = linea["Descripcion"];
					dr["Campo3"] = linea["Precio"];
					dr["Campo4"] = linea["Moneda"];
					dr["Campo5"] = linea["Talle"];
					dr["Campo6"] = linea["Color"];
					resultado.Tables["Detalle"].Rows.Add(dr);
				}
			}
			dr = resultado.Tables["Cabecera"].NewRow();
			dr["Campo1"] = telefono;
			resultado.Tables["Cabecera"].Rows.Add(dr);
			return resultado;
		}
	}
}
