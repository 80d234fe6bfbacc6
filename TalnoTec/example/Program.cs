/*
 * Runs the branch listing for one company and prints each detail row and the header's count. A
 * non-numeric first argument makes long.Parse throw before any database work.
 */
using System;
using System.Data;
using System.IO;

// Lists the branches of a company (default 1) with TalnoTec's InfSucursal report
class Program
{
	static void Main(string[] args)
	{
		long empresa = args.Length > 0 ? long.Parse(args[0]) : 1;
		string xsd = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DsBalance.xsd");
		DataSet ds = new TalnoTec.Informes().InfSucursal(xsd, empresa, "EMPRESA " + empresa, 0, "");
		foreach (DataRow fila in ds.Tables["Detalle"].Rows)
			Console.WriteLine("{0}  {1}  {2}  {3}", fila["Campo1"], fila["Campo2"], fila["Campo3"], fila["Campo8"]);
		Console.WriteLine("{0} sucursales", ds.Tables["Cabecera"].Rows[0]["Numero1"]);
	}
}
