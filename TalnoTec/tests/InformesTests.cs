/*
 * Checks the Informes reports, and two lookups of Funcion.Funcion, against real queries. The
 * constructor, which xUnit runs before each test, empties the report tables, reinserts user 70 and
 * seeds zone 1, branch '01' and currencies 1 and 2 for company 7. Each test then inserts its own
 * rows, calls one report and asserts on the Detalle and Cabecera rows it returns. Because every
 * test shares the same tables, the assembly attribute turns off parallel runs. Helpers run SQL,
 * seed two sales, count message boxes on a window thread and read private connection fields by
 * reflection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using BD;
using TalnoTec;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TalnoTec.Tests
{
	// Through Informes, ABD, SqlClient, the SQL Server stand-in and PostgreSQL, on rows that each test inserts (company 7)
	public class InformesTests
	{
		/// <summary>
		/// Every report reads its Detalle and Cabecera tables from this schema file, copied next to
		/// the test assembly.
		/// </summary>
		static readonly string Xsd = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DsBalance.xsd");
		readonly Informes informes = new Informes();

		public InformesTests()
		{
			// User 70 is deleted before it is inserted so the insert does not meet a key left by
			// an earlier test. Every other listed table is emptied entirely.
			Sql("DELETE FROM USUARIO WHERE CODUSUARIO = 70", "INSERT INTO USUARIO (CODUSUARIO, DESUSUARIO, USUGRA) VALUES (70, 'PRUEBA', 'PRUEBA')");
			foreach (var tabla in new[] { "PRODUCTOS", "SUCURSAL", "PRODUCTOSUCURSAL", "ZONA", "CLIENTES", "TIPOCOMPROBANTE", "VENDEDOR", "MONEDA", "VENTAS", "VENTASDETALLE", "DEVOLUCION",
				"BANCO", "COBRANZAS", "TIPOFORMACOBRO", "ESTADOCHEQUE", "PLANCUENTAS", "CHEQUERECIBIDO", "CAJA", "CAJAINGRESOS", "CAJAFACTURASCOBRADAS", "CAJAFORMACOBRO", "PRECIO" })
				Sql("DELETE FROM " + tabla);
			Sql("INSERT INTO ZONA VALUES (1, 'Z1', 'NORTE')",
				"INSERT INTO SUCURSAL VALUES (1, 7, '01', 'CENTRO', 'MCAL LOPEZ 100', '021 555', 1, 70, '2026-03-15')",
				"INSERT INTO MONEDA VALUES (1, 7, 'GS', 'GUARANIES', 'Gs', 0)",
				"INSERT INTO MONEDA VALUES (2, 7, 'DL', 'DOLARES', 'US$', 2)");
		}

		/// <summary>
		/// Each call opens its own connection and runs the statements in order. Any failing
		/// statement throws out of the loop and fails the test.
		/// </summary>
		static void Sql(params string[] sentencias)
		{
			var ser = new ABD();
			var cnn = ser.Abrir();
			foreach (var s in sentencias) new System.Data.SqlClient.SqlCommand(s, cnn).ExecuteNonQuery();
			ser.Cerrar(ref cnn);
		}

		// A cash sale in GS (1000 + 100 IVA, cost 600) and a credit sale in DL (10 + 1 at 7000) by seller V01
		static void Ventas()
		{
			// Sale 1 is number 1001 and sale 2 is number 1002, both for client C01. The detail
			// rows give sale 1 the cost 2 × 300 = 600 used by the profit checks.
			Sql("INSERT INTO CLIENTES VALUES (1, 'C01', 'PEREZ', 'JUAN', 1)",
				"INSERT INTO TIPOCOMPROBANTE VALUES (1, 'FC', 'FACTURA')",
				"INSERT INTO VENDEDOR VALUES (1, 'V01', 'ANA')",
				"INSERT INTO VENTAS VALUES (1, 7, 1, 1, 1, 1, 1, 1001, '2026-03-15', 0, 0, 1000, 100, 0, 1, 0, 1, 0)",
				"INSERT INTO VENTAS VALUES (2, 7, 1, 1, 1, 1, 2, 1002, '2026-03-16', 0, 0, 10, 1, 0, 7000, 0, 1, 1)",
				"INSERT INTO VENTASDETALLE VALUES (1, 1, 2, 300)",
				"INSERT INTO VENTASDETALLE VALUES (2, 1, 1, 5)");
		}

		/// <summary>
		/// Fills every range and description with empty strings, takes sale types 1 to 2, adds no
		/// condition and orders by NUMFACTURA ascending. So row 0 is sale 1001 and row 1 is sale
		/// 1002.
		/// </summary>
		DataSet VentasporVendedor(long codMoneda, string cotizacion, int decimales) =>
			informes.InfVentasporVendedor(Xsd, 7, "EMPRESA", codMoneda, "", "", cotizacion, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 2, "", " ORDER BY NUMFACTURA", " ASC", "", decimales);

		static DataRow[] Filas(DataSet ds, string tabla) => ds.Tables[tabla].Rows.Cast<DataRow>().ToArray();

		// Runs a report on a window thread of its own, answers OK to each message box that it shows and gives back how many it showed
		static int Avisos(Action informe)
		{
			int avisos = 0;
			Exception falla = null;
			// The report runs on a new STA thread so that its message boxes have a UI thread. The
			// WinForms timer only ticks while that thread pumps messages, which a modal dialog
			// does.
			var hilo = new Thread(() =>
			{
				var vistos = new HashSet<Form>();
				var reloj = new System.Windows.Forms.Timer { Interval = 100 };
				reloj.Tick += (s, e) =>
				{
					// Each 100 ms tick walks the open forms. The HashSet counts a modal form once
					// even if it survives several ticks, and setting DialogResult closes the form.
					foreach (var f in Application.OpenForms.Cast<Form>().ToArray())
						if (f.Modal && vistos.Add(f))
						{
							avisos++;
							f.DialogResult = DialogResult.OK;
						}
				};
				reloj.Start();
				// An exception from the report is kept and rethrown on the test thread after Join,
				// with its original stack trace, through ExceptionDispatchInfo.
				try { informe(); } catch (Exception ex) { falla = ex; }
				reloj.Dispose();
			});
			hilo.SetApartmentState(ApartmentState.STA);
			hilo.Start();
			hilo.Join();
			if (falla != null) ExceptionDispatchInfo.Capture(falla).Throw();
			return avisos;
		}

		/// <summary>
		/// Reads the private connection field named conexion by reflection. A field that was never
		/// assigned is null, and reading its State then throws.
		/// </summary>
		static ConnectionState Estado(Informes informe, string conexion) =>
			((System.Data.SqlClient.SqlConnection)typeof(Informes).GetField(conexion, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(informe)).State;

		[Fact]
		public void UbicacionProductoListaDondeEstaCadaProducto()
		{
			Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO) VALUES (1, 7, '779001', 'REMERA ')",
				"INSERT INTO PRODUCTOSUCURSAL VALUES (1, 1, 'ESTANTE 3', '2026-03-15')");
			// 'REMERA ' comes back trimmed and the date as dd/MM/yyyy, and Numero1 of the header
			// counts the one location row.
			var ds = informes.InfUbicacionProducto(Xsd, 7, "EMPRESA", 1, "CENTRO");
			var d = Filas(ds, "Detalle").Single();
			Assert.Equal(new object[] { "779001", "REMERA", "01", "CENTRO", "ESTANTE 3", "15/03/2026" }, new[] { d["Campo1"], d["Campo2"], d["Campo3"], d["Campo4"], d["Campo5"], d["Campo6"] });
			Assert.Equal(1m, Filas(ds, "Cabecera").Single()["Numero1"]);
		}

		[Fact]
		public void UnEsquemaSinCabeceraAvisaElError()
		{
			var sinCabecera = Path.Combine(Path.GetTempPath(), "SinCabecera.xsd");
			// Renaming the Cabecera table makes each report's header access fail inside its own
			// try. So each call shows exactly one message box instead of throwing.
			File.WriteAllText(sinCabecera, File.ReadAllText(Xsd).Replace("\"Cabecera\"", "\"Otra\""));
			Assert.Equal(1, Avisos(() => informes.InfUbicacionProducto(sinCabecera, 7, "EMPRESA", 1, "CENTRO")));
			Assert.Equal(1, Avisos(() => informes.InfSucursal(sinCabecera, 7, "EMPRESA", 1, "CENTRO")));
		}

		[Fact]
		public void VentasporVendedorDaCadaFacturaEnSuMoneda()
		{
			Ventas();
			// With report currency 1 at rate 1, sale 1 keeps its own amounts: total 1000 + 100 =
			// 1100, profit 1000 − 600 = 400 and percentage 400 × 100 / 1000 = 40. Sale 2 is
			// converted: 11 × 7000 / 1 = 77000.
			var d = Filas(VentasporVendedor(1, "1", 0), "Detalle");
			Assert.Equal(2, d.Length);
			Assert.Equal(new object[] { "1001", "PEREZ JUAN", "V01", "15/03/2026" }, new[] { d[0]["Campo6"], d[0]["Campo8"], d[0]["Campo2"], d[0]["Campo3"] });
			Assert.Equal(new[] { 1100m, 400m, 40m, 600m }, new[] { d[0]["Numero4"], d[0]["Numero5"], d[0]["Numero6"], d[0]["Numero8"] }.Select(Convert.ToDecimal));
			Assert.Equal(77000m, d[1]["Numero4"]);
		}

		[Fact]
		public void OtraMonedaDelInformeDivideLaCotizacionYRedondea()
		{
			Ventas();
			// With report currency 2 at rate 7000 and 2 decimals, sale 1 becomes 1100 / 7000 =
			// 0.157… → 0.16. Sale 2, already in currency 2, keeps 10 + 1 = 11.
			var d = Filas(VentasporVendedor(2, "7000", 2), "Detalle");
			Assert.Equal(0.16m, d[0]["Numero4"]);
			Assert.Equal(11m, Convert.ToDecimal(d[1]["Numero4"]));
		}

		[Fact]
		public void VentasporVendedorResumenSeparaVentasYDevoluciones()
		{
			Ventas();
			Sql("INSERT INTO DEVOLUCION VALUES (1, 7, 1, 1, 0, 100, 10, 0, 110, 1)");
			// With both sales in GS, the VENTAS row adds 1100 + 77000 = 78100 in Numero4. The
			// return's 110 appears only in Numero5 of the DEVOLUCION row.
			var d = Filas(informes.InfVentasporVendedorResumen(Xsd, 7, "EMPRESA", "GS", "GUARANIES", 1, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 2, "", "", "", ""), "Detalle");
			var ventas = d.Single(f => (string)f["Campo8"] == "VENTAS");
			var devolucion = d.Single(f => (string)f["Campo8"] == "DEVOLUCION");
			Assert.Equal(new[] { 78100m, 0m }, new[] { ventas["Numero4"], ventas["Numero5"] }.Select(Convert.ToDecimal));
			Assert.Equal(new[] { 0m, 110m }, new[] { devolucion["Numero4"], devolucion["Numero5"] }.Select(Convert.ToDecimal));
			Assert.Equal("ANA", ventas["Campo4"]);
		}

		DataSet Cheques(string tipoFecha)
		{
			Sql("INSERT INTO CLIENTES VALUES (1, 'C01', 'PEREZ', 'JUAN', 1)",
				"INSERT INTO TIPOCOMPROBANTE VALUES (2, 'RC', 'RECIBO')",
				"INSERT INTO BANCO VALUES (1, 'B01', 'BANCO UNO')",
				"INSERT INTO TIPOFORMACOBRO VALUES (1, 'CH', 'CHEQUE')",
				"INSERT INTO COBRANZAS VALUES (1, 1, 1, 2, '0001', 1, '2026-03-01')",
				"INSERT INTO ESTADOCHEQUE VALUES (1, 7, 'E1', 'EN CARTERA', 1, 5, 70, '2026-03-01')",
				"INSERT INTO CHEQUERECIBIDO VALUES (1, 7, 1, 1, 1, 1, 1, 1, 1, 70, '12345', 'LIBRADOR SA', '2026-04-30', '2026-03-01', 500, 1)");
			// The column name passed as tipoFecha decides which date goes in Campo5 and which
			// label goes in Campo14.
			return informes.InfChequeRecibido(Xsd, 7, "EMPRESA", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, "GS", "GUARANIES", 1, 0, "", "", "", "", tipoFecha);
		}

		[Fact]
		public void ChequeRecibidoPorFechaDeVencimiento()
		{
			var d = Filas(Cheques("CR.FECHAVCTO"), "Detalle").Single();
			Assert.Equal(new object[] { "30/04/2026", "Fecha Vencimiento:", "01/03/2026", "12345", "PEREZ , JUAN", "RC", "0001", "BANCO UNO" },
				new[] { d["Campo5"], d["Campo14"], d["Campo12"], d["Campo8"], d["Campo10"], d["Campo16"], d["Campo17"], d["Campo7"] });
			Assert.Equal(500m, Convert.ToDecimal(d["Numero2"]));
		}

		[Fact]
		public void ChequeRecibidoPorFechaDeMovimiento()
		{
			var d = Filas(Cheques("C.FECHACOBRO"), "Detalle").Single();
			// With the collection date chosen, the two dates swap places and Campo15 marks the due
			// date.
			Assert.Equal(new object[] { "01/03/2026", "Fecha Movimiento:", "30/04/2026", " Vcto." }, new[] { d["Campo5"], d["Campo14"], d["Campo12"], d["Campo15"] });
		}

		[Fact]
		public void EstadoChequeConSuCuenta()
		{
			Sql("INSERT INTO ESTADOCHEQUE VALUES (1, 7, 'E1', 'EN CARTERA', 1, 5, 70, '2026-03-01')",
				"INSERT INTO ESTADOCHEQUE VALUES (2, 7, 'E2', 'RECHAZADO', 0, NULL, 70, '2026-03-02')",
				"INSERT INTO PLANCUENTAS VALUES (5, 7, '1.1.01', 'VALORES A DEPOSITAR')");
			var ds = informes.InfEstadoCheque(Xsd, 7, "EMPRESA");
			// The rows are sorted by state code because the assertions must not rely on the
			// report's order. E1, with flag 1 and account 5, shows SI and the account code. E2,
			// with flag 0 and a NULL account, shows NO and an empty string. The header counts
			// both.
			var d = Filas(ds, "Detalle").OrderBy(f => f["Campo1"]).ToArray();
			Assert.Equal(new object[] { "E1", "SI", "1.1.01", "VALORES A DEPOSITAR", "01/03/2026" }, new[] { d[0]["Campo1"], d[0]["Campo3"], d[0]["Campo4"], d[0]["Campo5"], d[0]["Campo6"] });
			Assert.Equal(new object[] { "NO", "" }, new[] { d[1]["Campo3"], d[1]["Campo4"] });
			Assert.Equal(2m, Filas(ds, "Cabecera").Single()["Numero1"]);
		}

		[Fact]
		public void SucursalListaTodas()
		{
			Sql("INSERT INTO SUCURSAL VALUES (2, 7, '02', 'SUR', '', '', 1, 70, '2026-03-15')");
			var d = Filas(informes.InfSucursal(Xsd, 7, "EMPRESA", 1, "CENTRO"), "Detalle");
			Assert.Equal(new object[] { "01", "02" }, d.Select(f => f["Campo1"]));
			Assert.Equal(new object[] { "MCAL LOPEZ 100", "021 555", "NORTE", "PRUEBA" }, new[] { d[0]["Campo3"], d[0]["Campo4"], d[0]["Campo8"], d[0]["Campo5"] });
		}

		[Fact]
		public void SucursalConMenuUnoFiltraElRangoDeCodigos()
		{
			Sql("INSERT INTO SUCURSAL VALUES (2, 7, '02', 'SUR', '', '', 1, 70, '2026-03-15')",
				"INSERT INTO SUCURSAL VALUES (3, 7, '03', 'ESTE', '', '', 1, 70, '2026-03-15')");
			// The overload with bounds '02' to '03' and menu value 1 leaves out branch '01'.
			var d = Filas(informes.InfSucursal(Xsd, 7, "EMPRESA", 1, "CENTRO", "02", "03", 1), "Detalle");
			Assert.Equal(new object[] { "02", "03" }, d.Select(f => f["Campo1"]));
		}

		[Fact]
		public void ControlCargaMovimientosCajaDaFacturasYFormasDeCobro()
		{
			Ventas();
			Sql("INSERT INTO TIPOFORMACOBRO VALUES (1, 'EF', 'EFECTIVO')",
				"INSERT INTO CAJA VALUES ('1', 'CAJA 1')",
				"INSERT INTO CAJAINGRESOS VALUES (1, 7, '1', '2026-03-15', 1, 0, 1, 0)",
				"INSERT INTO CAJAFACTURASCOBRADAS VALUES (1, 1)",
				"INSERT INTO CAJAFORMACOBRO VALUES (1, 1, 1, 1, 1, 1100)");
			// Cash entry 1 paid sale 1001 with 1100 in form EF. So the detail has one invoice row
			// (Numero10 = 1) followed by one collection-form row (Numero10 = 2), both for 1100.
			// Campo5 holds FC on the first row and EF on the second.
			var ds = informes.infControlCargaMovimientosCaja(Xsd, 7, "EMPRESA", "", "", "", "", 1, "GS", "1", 0, 0, "");
			var d = Filas(ds, "Detalle");
			Assert.Equal(new object[] { 1m, 2m }, d.Select(f => f["Numero10"]));
			Assert.Equal(new object[] { "15/03/2026", "CAJA 1", "FC", "1001" }, new[] { d[0]["Campo1"], d[0]["Campo2"], d[0]["Campo5"], d[0]["Campo6"] });
			Assert.Equal("EF", d[1]["Campo5"]);
			Assert.All(d, f => Assert.Equal(1100m, Convert.ToDecimal(f["Numero4"])));
			Assert.Equal(1m, Filas(ds, "Cabecera").Single()["Numero1"]);
		}

		[Fact]
		public void ControlCargaMovimientosCajaDejaLosCentavosDeUnCobroEnLaMonedaDelIngreso()
		{
			Sql("INSERT INTO TIPOFORMACOBRO VALUES (1, 'EF', 'EFECTIVO')",
				"INSERT INTO CAJA VALUES ('1', 'CAJA 1')",
				"INSERT INTO CAJAINGRESOS VALUES (2, 7, '1', '2026-03-15', 2, 0, 7000, 0)",
				"INSERT INTO CAJAFORMACOBRO VALUES (1, 2, 1, 2, 7000, 10.75)");
			// A collection of 10.75 in currency 2 at rate 7000 keeps its cents when the report
			// uses currency 2 with 2 decimals.
			var d = Filas(informes.infControlCargaMovimientosCaja(Xsd, 7, "EMPRESA", "", "", "", "", 2, "DL", "7000", 2, 2, ""), "Detalle").Single();
			Assert.Equal(10.75m, Convert.ToDecimal(d["Numero3"]));
		}

		[Fact]
		public void UnaConsultaDeCajaOFacturasQueFallaAvisaYCierraLasConexiones()
		{
			var facturas = new Informes();
			// '31/02/2026' is not a valid date, so each filter makes its query fail. Each report
			// must show one message box and leave its connections closed. Estado also requires
			// that the cash report has assigned cnn2. The second report runs on its own instance,
			// so each checked field belongs to one report.
			Assert.Equal(1, Avisos(() => informes.infControlCargaMovimientosCaja(Xsd, 7, "EMPRESA", "", "", "", "", 1, "GS", "1", 0, 0, "AND CI.FECINGRESO >= '31/02/2026'")));
			Assert.Equal(1, Avisos(() => facturas.infControlFacturas(Xsd, 7, "EMPRESA", "", "", "", "", 1, "GS", "1", 0, "AND V.FECHAVENTA >= '31/02/2026'")));
			Assert.Equal(new[] { ConnectionState.Closed, ConnectionState.Closed, ConnectionState.Closed }, new[] { Estado(informes, "cnn"), Estado(informes, "cnn2"), Estado(facturas, "cnn") });
		}

		[Fact]
		public void ControlFacturasSeparaContadoYCredito()
		{
			Ventas();
			// The extra condition repeats the company filter. Sale 1001 shows 'NO COBRADO', number
			// 1001, 1100 in Numero2 and no Numero3. Sale 2 shows the client and 77000 in Numero3.
			var d = Filas(informes.infControlFacturas(Xsd, 7, "EMPRESA", "", "", "", "", 1, "GS", "1", 0, "AND V.CODEMPRESA = 7"), "Detalle");
			Assert.Equal(new object[] { "NO COBRADO", "PEREZ JUAN" }, d.Select(f => f["Campo4"]));
			Assert.Equal(new[] { 1001m, 1100m }, new[] { d[0]["Numero1"], d[0]["Numero2"] }.Select(Convert.ToDecimal));
			Assert.Equal(DBNull.Value, d[0]["Numero3"]);
			Assert.Equal(77000m, Convert.ToDecimal(d[1]["Numero3"]));
		}

		[Fact]
		public void ImpEtiquetaDaUnaFilaPorEtiqueta()
		{
			var detalle = new DataTable("detDetalle");
			foreach (var c in new[] { "Codigo", "Descripcion", "Cantidad", "Precio", "Moneda", "Talle", "Color" }) detalle.Columns.Add(c);
			detalle.Rows.Add("779001", "REMERA", "2", "1650", "Gs", "M", "AZUL");
			detalle.Rows.Add("779002", "MEDIA", "1", "100", "Gs", "U", "NEGRO");
			// Quantities '2' and '1' give three label rows, and the schema path goes last here.
			var ds = informes.ImpEtiqueta(detalle, "021 555", Xsd);
			Assert.Equal(new object[] { "779001", "779001", "779002" }, Filas(ds, "Detalle").Select(f => f["Campo1"]));
			var d = Filas(ds, "Detalle")[0];
			Assert.Equal(new object[] { "REMERA", "1650", "Gs", "M", "AZUL" }, new[] { d["Campo2"], d["Campo3"], d["Campo4"], d["Campo5"], d["Campo6"] });
			Assert.Equal("021 555", Filas(ds, "Cabecera").Single()["Campo1"]);
		}

		[Fact]
		public void FuncionLeeLaPrimeraFilaONada()
		{
			Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO) VALUES (4, 7, '779004', 'GORRA  ')",
				"INSERT INTO PRECIO VALUES (4, 7, 1, 1, 1500)");
			var f = new Funcion.Funcion();
			// Validar_Tabla returns the code of the matching row, or 0 when none matches.
			// Descripcion_Tabla returns the value with trailing spaces removed, or null for a
			// missing row or a null key.
			Assert.Equal(4, f.Validar_Tabla("CODPRODUCTO", "PRODUCTOS", "CODIGOBARRA", "779004", 7));
			Assert.Equal(0, f.Validar_Tabla("CODPRODUCTO", "PRODUCTOS", "CODIGOBARRA", "NOEXISTE", 7));
			Assert.Equal("GORRA", f.Descripcion_Tabla("DESPRODUCTO", "PRODUCTOS", "CODPRODUCTO", "4", 7));
			Assert.Null(f.Descripcion_Tabla("DESPRODUCTO", "PRODUCTOS", "CODPRODUCTO", "5", 7));
			Assert.Null(f.Descripcion_Tabla("DESPRODUCTO", "PRODUCTOS", "CODPRODUCTO", null, 7));
			Assert.Equal(1500m, decimal.Parse(f.Descripcion_Tabla("'') AS NADA,ISNULL(P.PRECIOVENTA,0", "PRECIO P", "P.CODPRODUCTO = 4  AND CODEMPRESA = 7 --------", "MARCOS(", 1)));
		}
	}
}
