/*
 * Builds three reports as DataSets: sales and returns per seller, received cheques, and cheque
 * states. Each method loads its table layout from the file named by its first argument and opens a
 * connection through ser. It then concatenates the SQL from the company code and caller-supplied
 * fragments, copies every reader row into the Detalle table and adds one summary row to Cabecera.
 * The connection, command, reader and SQL text live in instance fields shared by all report
 * methods, so one Informes object must not run two reports at once. Errors while reading are shown
 * in a message box, and the partly filled set is still returned.
 */
namespace TalnoTec
{
    using BD;
    using Microsoft.VisualBasic;
    using System;
    using System.Data;
    using System.Data.SqlClient;

    public partial class Informes
    {
        /// <summary>
        /// Sums sales and returns per seller. condiciones is appended to the sales WHERE clause and
        /// condev to the returns WHERE clause as raw SQL, so each must be empty or start with a
        /// connective such as AND. The Desde, Hasta and Des arguments only fill header labels.
        /// </summary>
        public DataSet InfVentasporVendedorResumen(string Direccion, long EmpCodigo, string EmpDescripcion, string MonedaInforme, string DesMonedaInforme, decimal CotizacionMonedaInf, string DesdeSucursal, string HastaSucursal, string DesdeNumero, string HastaNumero, string DesdeVendedor, string HastaVendedor, string DesdeMoneda, string HastaMoneda, string DesdeComprobante, string HastaComprobante, string DesdeFecha, string HastaFecha, string DesSuc1, string DesSuc2, string DesVendedor1, string DesVendedor2, string DesComprobante1, string DesComprobante2, string DesMoneda1, string DesMoneda2, int DTipoDeVta, int HTipoDeVta, string condiciones, string Orden, string Ascendente, string condev)
        {
            DataRow row;
            DataSet set = new DataSet();
            set.Dispose();
            // The file must yield Detalle and Cabecera tables with the Campo and Numero columns
            // written below. Failures here and in Abrir happen before the try blocks, so they
            // reach the caller instead of a message box.
            set.ReadXml(Direccion);
            this.cnn = this.ser.Abrir();
            // The batch declares its own variables. Only @Empre, @Mone and the two sale-type
            // bounds get values here; the rest stay NULL unless condiciones or condev assign them.
            // EmpCodigo and the two ints are written into the text as literals, while the currency
            // is sent as the @MonedaInforme parameter.
            this.sql = "DECLARE @DESDE DATETIME, @HASTA DATETIME, @DESNUMERO NUMERIC(18), @HASNUMERO NUMERIC(18),@DesSucursal VARCHAR(5), @HasSucursal VARCHAR(5), @DESVENDEDOR VARCHAR(5), @HASVENDEDOR VARCHAR(5), @EMPRE NUMERIC(9),@DESCOMPROBANTE VARCHAR(5), @HASCOMPROBANTE VARCHAR(5),@DTIPOVENTA NUMERIC(5), @HTIPOVENTA NUMERIC(5), @DesMoneda varchar(5), @HasMoneda varchar(5), @MONE VARCHAR(5)  set @Empre \t\t= " + EmpCodigo;
            this.sql = this.sql + "  set @Mone \t\t    = @MonedaInforme";
            this.sql = this.sql + "  set @DTipoventa\t= ";
            this.sql = this.sql + DTipoDeVta;
            this.sql = this.sql + "  set @HTipoventa\t= ";
            this.sql = this.sql + HTipoDeVta;
            this.sql = this.sql + "  ";
            // Sales branch: one row per seller, with each document's totals multiplied by its
            // COTIZACION1 before summing. Only ESTADO = 0 sales inside the sale-type range count.
            // Branch number and name are MAX over the group, so a seller with sales in several
            // branches shows the highest one.
            this.sql = (this.sql + " SELECT  MAX(RTRIM(VN.NUMVENDEDOR)) AS NUMVENDEDOR, MAX(VN.CODVENDEDOR) AS CODVENDEDOR, MAX(RTRIM(VN.DESVENDEDOR)) AS VENDEDOR, MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS SUCURSAL, SUM(V.TOTALEXENTA * V.COTIZACION1) AS TOTALEXENTA, SUM(V.TOTALGRAVADA * V.COTIZACION1) AS TOTALGRAVADAS, ") + "SUM(V.TOTALIVA * V.COTIZACION1) AS TOTALIVA, SUM(V.TOTALDESCUENTO * V.COTIZACION1) AS IMPORTEDESCUENTO, SUM((V.TOTALEXENTA * V.COTIZACION1) + ( V.TOTALGRAVADA * V.COTIZACION1) + (V.TOTALIVA * V.COTIZACION1) - (V.TOTALDESCUENTO * V.COTIZACION1)) AS IMPORTETOTAL, 'VENTAS' AS TIPOMOV FROM CLIENTES CL, VENTAS V, TIPOCOMPROBANTE TC, VENDEDOR VN, SUCURSAL S, MONEDA M WHERE CL.CODCLIENTE = V.CODCLIENTE AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODVENDEDOR = VN.CODVENDEDOR AND V.CODSUCURSAL= S.CODSUCURSAL AND V.CODMONEDA = M.CODMONEDA AND V.CODEMPRESA = @empre AND V.ESTADO = 0 AND V.TIPOVENTA BETWEEN @DTIPOVENTA AND @HTIPOVENTA ";
            // Returns branch: it has the same columns, but the seller comes from the client record
            // rather than from the document, and IMPORTETOTAL is TOTALDEVOLUCION. The literal
            // TIPOMOV tells the two branches apart after UNION ALL, so one seller can yield two
            // rows.
            this.sql = (this.sql + condiciones + " GROUP BY VN.CODVENDEDOR ") + " UNION ALL " + " SELECT  MAX(RTRIM(VN.NUMVENDEDOR)) AS NUMVENDEDOR, MAX(VN.CODVENDEDOR) AS CODVENDEDOR, MAX(RTRIM(VN.DESVENDEDOR)) AS VENDEDOR, MAX(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS SUCURSAL, SUM(D.TOTALEXENTA * D.COTIZACION1) AS TOTALEXENTA, SUM(D.TOTALGRAVADA * D.COTIZACION1) AS TOTALGRAVADAS, SUM(D.TOTALIVA * D.COTIZACION1) AS TOTALIVA, SUM(D.TOTALDESCUENTO * D.COTIZACION1) AS IMPORTEDESCUENTO, SUM(D.TOTALDEVOLUCION * D.COTIZACION1) AS IMPORTETOTAL, 'DEVOLUCION' AS TIPOMOV FROM CLIENTES CL, VENDEDOR VN, SUCURSAL S, DEVOLUCION D WHERE CL.CODCLIENTE = D.CODCLIENTE AND CL.CODVENDEDOR = VN.CODVENDEDOR AND D.CODSUCURSAL= S.CODSUCURSAL AND D.CODEMPRESA = @empre ";
            // The ORDER BY applies to the whole union, so each seller's VENTAS and DEVOLUCION rows
            // sit together by CODVENDEDOR.
            this.sql = this.sql + condev + " GROUP BY VN.CODVENDEDOR ORDER BY CODVENDEDOR";
            try
            {
                this.cmd = new SqlCommand(this.sql, this.cnn);
                // Allows up to ten minutes instead of the default 30 seconds, since the union
                // scans both movement tables.
                this.cmd.CommandTimeout = 600;
                // A null currency is sent as an empty string, because AddWithValue with null
                // leaves the parameter without a value and execution fails.
                this.cmd.Parameters.AddWithValue("@MonedaInforme", MonedaInforme ?? string.Empty);
                this.dar = this.cmd.ExecuteReader();
                try
                {
                    while (this.dar.Read())
                    {
                        row = set.Tables["Detalle"].NewRow();
                        row["Campo1"] = this.dar["NUMSUCURSAL"];
                        row["Campo2"] = this.dar["NUMVENDEDOR"];
                        row["Campo4"] = this.dar["VENDEDOR"];
                        row["Campo7"] = this.dar["SUCURSAL"];
                        row["Campo8"] = this.dar["TIPOMOV"];
                        // Each sum is divided by CotizacionMonedaInf, so a summed 1000 with a rate
                        // of 5 gives 200. A zero rate throws DivideByZeroException, which the
                        // inner catch reports.
                        row["Numero1"] = Convert.ToDecimal(this.dar["TOTALEXENTA"]) / CotizacionMonedaInf;
                        row["Numero2"] = Convert.ToDecimal(this.dar["TOTALGRAVADAS"]) / CotizacionMonedaInf;
                        row["Numero3"] = Convert.ToDecimal(this.dar["TOTALIVA"]) / CotizacionMonedaInf;
                        // The total goes to Numero4 for sales and to Numero5 for returns, with the
                        // other set to 0. This lets the report total both columns separately.
                        if ((string)this.dar["TIPOMOV"] == "VENTAS")
                        {
                            row["Numero4"] = Convert.ToDecimal(this.dar["IMPORTETOTAL"]) / CotizacionMonedaInf;
                            row["Numero5"] = 0;
                        }
                        else
                        {
                            row["Numero4"] = 0;
                            row["Numero5"] = Convert.ToDecimal(this.dar["IMPORTETOTAL"]) / CotizacionMonedaInf;
                        }
                        row["Numero9"] = Convert.ToDecimal(this.dar["IMPORTEDESCUENTO"]) / CotizacionMonedaInf;
                        set.Tables["Detalle"].Rows.Add(row);
                    }
                    // The header row is written only after the loop completes, so an error
                    // mid-read leaves Cabecera with no rows.
                    row = set.Tables["Cabecera"].NewRow();
                    row["Campo1"] = EmpDescripcion;
                    // Each range bound is shown as its right-trimmed code, a space and its
                    // description. Sellers go to Campo11 and Campo12, and the end date goes to
                    // Campo15, not in field order.
                    row["Campo2"] = Strings.RTrim(DesdeSucursal) + " " + Strings.RTrim(DesSuc1);
                    row["Campo3"] = Strings.RTrim(HastaSucursal) + " " + Strings.RTrim(DesSuc2);
                    row["Campo4"] = DesdeNumero;
                    row["Campo5"] = HastaNumero;
                    row["Campo11"] = Strings.RTrim(DesdeVendedor) + " " + Strings.RTrim(DesVendedor1);
                    row["Campo12"] = Strings.RTrim(HastaVendedor) + " " + Strings.RTrim(DesVendedor2);
                    row["Campo6"] = Strings.RTrim(DesdeComprobante) + " " + Strings.RTrim(DesComprobante1);
                    row["Campo7"] = Strings.RTrim(HastaComprobante) + " " + Strings.RTrim(DesComprobante2);
                    row["Campo8"] = DesdeFecha;
                    row["Campo15"] = HastaFecha;
                    row["Campo9"] = MonedaInforme + " " + DesMonedaInforme;
                    row["Campo13"] = Strings.RTrim(DesdeMoneda) + " " + Strings.RTrim(DesMoneda1);
                    row["Campo14"] = Strings.RTrim(HastaMoneda) + " " + Strings.RTrim(DesMoneda2);
                    set.Tables["Cabecera"].Rows.Add(row);
                }
                catch (Exception ex)
                {
                    Interaction.MsgBox("Error\r\n" + ex.Message, MsgBoxStyle.OkOnly, null);
                }
                finally
                {
                    this.dar.Close();
                    this.ser.Cerrar(ref this.cnn);
                    this.ser.Cerrar(ref this.cnn);
                }
            }
            catch (Exception ex)
            {
                // Reached when building or executing the command fails: the connection is closed
                // and the set is returned holding only its empty tables.
                Interaction.MsgBox("Error\r\n" + ex.Message, MsgBoxStyle.OkOnly, null);
                this.ser.Cerrar(ref this.cnn);
            }
            return set;
        }

        /// <summary>
        /// Lists the company's received cheques, sorted by branch, state, chosen date and document.
        /// condiciones sits between the WHERE clause and ORDER BY with no space added, so non-empty
        /// text must start with a connective and end in whitespace. tipoFecha is inserted as a
        /// column expression inside the ORDER BY, and orden and Ascendente follow the fixed sort
        /// keys verbatim.
        /// </summary>
        public DataSet InfChequeRecibido(string Direccion, long EmpCodigo, string EmpDescripcion, string desdeSucursal, string hastaSucursal, string desdeCliente, string hastaCliente, string desdeBanco, string hastaBanco, string desdeEstado, string hastaEstado, string desdeFecha, string hastaFecha, string desdeMoneda, string hastaMoneda, string desSucursal1, string desSucursal2, string desCliente1, string desCliente2, string desBanco1, string desBanco2, string desEstado1, string desEstado2, string desMoneda1, string desMoneda2, long codMoneda, string MonedaInforme, string desMonedaInforme, decimal CotizacionMonedaInf, int decimalMonedaInf, string condiciones, string orden, string desOrden, string Ascendente, string tipoFecha)
        {
            DataRow row;
            DataSet set = new DataSet();
            set.Dispose();
            set.ReadXml(Direccion);
            this.cnn = this.ser.Abrir();
            // Only the currency, branch and bank joins are inner. A cheque with no matching
            // collection still appears, with empty receipt fields and NULL client columns, because
            // CLIENTES is reached through COBRANZAS. Dates become dd/mm/yyyy text through style
            // 103.
            this.sql = "SELECT RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, (RTRIM(CL.APELLIDO)+' , '+RTRIM(CL.NOMBRE)) AS CLIENTE, RTRIM(CR.NUMCHEQUE) AS NUMCHEQUE, CR.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, ISNULL(RTRIM(TP.NUMTIPOCOMPRO), '') AS NUMTIPOCOMPRO, ISNULL(RTRIM(C.NUMCOMPROBANTE), '') AS NUMRECIBO, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(B.NUMBANCO) AS NUMBANCO, RTRIM(B.DESBANCO) AS DESBANCO, CONVERT(VARCHAR(10), C.FECHACOBRO, 103) AS FECHAMOV, CONVERT(VARCHAR(10), CR.FECHAVCTO, 103) AS FECHAVENCIMIENTO, CONVERT(VARCHAR(10), CR.FECGRA, 103) AS FECGRA, RTRIM(TC.NUMFORCOBRO) AS NUMFORCOBRO, RTRIM(TC.DESFORCOBRO) AS DESFORCOBRO, RTRIM(E.NUMESTADO) AS NUMESTADO, RTRIM(E.DESESTADO) AS DESESTADO, RTRIM(U.USUGRA) AS USUGRA, CR.IMPORTE AS IMPORTE, (CR.IMPORTE * CR.COTIZACION1) AS IMPORTEINFORME, RTRIM(CR.LIBRADOR) AS LIBRADOR FROM CHEQUERECIBIDO CR INNER JOIN MONEDA M ON CR.CODMONEDA = M.CODMONEDA INNER JOIN SUCURSAL S ON CR.CODSUCURSAL = S.CODSUCURSAL INNER JOIN BANCO B ON CR.CODBANCO = B.CODBANCO LEFT OUTER JOIN COBRANZAS C ON CR.CODCOBRANZA = C.CODCOBRANZA AND CR.COB_CODMONEDA = C.MON_CODMONEDA AND CR.CODFORCOBRO = C.CODFORCOBRO LEFT OUTER JOIN TIPOCOMPROBANTE TP ON C.CODCOMPROBANTE = TP.CODCOMPROBANTE LEFT OUTER JOIN TIPOFORMACOBRO TC ON CR.CODFORCOBRO = TC.CODFORCOBRO LEFT OUTER JOIN ESTADOCHEQUE E ON CR.CODESTADO = E.CODESTADO LEFT OUTER JOIN USUARIO U ON CR.CODUSUARIO = U.CODUSUARIO LEFT OUTER JOIN CLIENTES CL ON C.CODCLIENTE = CL.CODCLIENTE WHERE CR.CODEMPRESA = " + EmpCodigo + " ";
            this.sql = this.sql + condiciones + "ORDER BY S.NUMSUCURSAL, E.NUMESTADO, " + "CONVERT(DATETIME, " + tipoFecha + ", 103), NUMTIPOCOMPRO, NUMRECIBO, NUMBANCO, NUMCHEQUE " + orden + Ascendente;
            try
            {
                this.cmd = new SqlCommand(this.sql, this.cnn);
                this.cmd.CommandTimeout = 600;
                this.dar = this.cmd.ExecuteReader();
                try
                {
                    while (this.dar.Read())
                    {
                        row = set.Tables["Detalle"].NewRow();
                        row["Campo1"] = this.dar["NUMSUCURSAL"];
                        row["Campo2"] = this.dar["DESSUCURSAL"];
                        row["Campo3"] = this.dar["NUMESTADO"];
                        row["Campo4"] = this.dar["DESESTADO"];
                        // Only the exact text CR.FECHAVCTO makes the due date the main date. Any
                        // other tipoFecha puts the movement date in Campo5 and the due date in
                        // Campo12, with the matching labels in Campo14 and Campo15.
                        if (tipoFecha == "CR.FECHAVCTO")
                        {
                            row["Campo5"] = this.dar["FECHAVENCIMIENTO"];
                            row["Campo14"] = "Fecha Vencimiento:";
                            row["Campo12"] = this.dar["FECHAMOV"];
                            row["Campo15"] = " Emision";
                        }
                        else
                        {
                            row["Campo5"] = this.dar["FECHAMOV"];
                            row["Campo14"] = "Fecha Movimiento:";
                            row["Campo12"] = this.dar["FECHAVENCIMIENTO"];
                            row["Campo15"] = " Vcto.";
                        }
                        row["Campo16"] = this.dar["NUMTIPOCOMPRO"];
                        row["Campo17"] = this.dar["NUMRECIBO"];
                        row["Campo6"] = this.dar["NUMBANCO"];
                        row["Campo7"] = this.dar["DESBANCO"];
                        row["Campo8"] = this.dar["NUMCHEQUE"];
                        row["Campo9"] = this.dar["NUMCLIENTE"];
                        row["Campo10"] = this.dar["CLIENTE"];
                        row["Campo11"] = this.dar["NUMMONEDA"];
                        row["Campo13"] = this.dar["LIBRADOR"];
                        row["Numero1"] = this.dar["IMPORTE"];
                        // A cheque already in codMoneda keeps its amount. Otherwise IMPORTE times
                        // the cheque's rate is divided by CotizacionMonedaInf and rounded to
                        // decimalMonedaInf places: 100 at rate 7, with a report rate of 3.5 and 2
                        // decimals, gives 200.00.
                        if (codMoneda == Convert.ToDecimal(this.dar["CODMONEDA"]))
                        {
                            row["Numero2"] = this.dar["IMPORTE"];
                        }
                        else
                        {
                            row["Numero2"] = Math.Round(Convert.ToDecimal(this.dar["IMPORTEINFORME"]) / CotizacionMonedaInf, decimalMonedaInf);
                        }
                        row["Numero3"] = CotizacionMonedaInf;
                        set.Tables["Detalle"].Rows.Add(row);
                    }
                    // Unlike the sales report, these header labels are joined without trimming, so
                    // trailing spaces in codes stay.
                    row = set.Tables["Cabecera"].NewRow();
                    row["Campo1"] = EmpDescripcion;
                    row["Campo2"] = MonedaInforme + " " + desMonedaInforme;
                    row["Campo3"] = desOrden;
                    row["Campo4"] = desdeSucursal + " " + desSucursal1;
                    row["Campo5"] = hastaSucursal + " " + desSucursal2;
                    row["Campo6"] = desdeCliente + " " + desCliente1;
                    row["Campo7"] = hastaCliente + " " + desCliente2;
                    row["Campo8"] = desdeBanco + " " + desBanco1;
                    row["Campo9"] = hastaBanco + " " + desBanco2;
                    row["Campo10"] = desdeEstado + " " + desEstado1;
                    row["Campo11"] = hastaEstado + " " + desEstado2;
                    row["Campo12"] = desdeFecha;
                    row["Campo13"] = hastaFecha;
                    row["Campo14"] = desdeMoneda + " " + desMoneda1;
                    row["Campo15"] = hastaMoneda + " " + desMoneda2;
                    set.Tables["Cabecera"].Rows.Add(row);
                }
                catch (Exception ex)
                {
                    Interaction.MsgBox("Error\r\n" + ex.Message, MsgBoxStyle.OkOnly, null);
                }
                finally
                {
                    this.dar.Close();
                    this.ser.Cerrar(ref this.cnn);
                    this.ser.Cerrar(ref this.cnn);
                }
            }
            catch (Exception ex)
            {
                Interaction.MsgBox("Error\r\n" + ex.Message, MsgBoxStyle.OkOnly, null);
                this.ser.Cerrar(ref this.cnn);
            }
            return set;
        }

        /// <summary>
        /// Lists every cheque state of the company with its optional ledger account, and puts the
        /// row count in the header. Here the command runs before any try, so a query failure
        /// reaches the caller; only errors during reading are shown in a message box.
        /// </summary>
        public DataSet InfEstadoCheque(string Direccion, long EmpCodigo, string EmpDescripcion)
        {
            DataRow row;
            DataSet set = new DataSet();
            set.ReadXml(Direccion);
            this.cnn = this.ser.Abrir();
            this.sql = "";
            // The two correlated subqueries fetch the account number and description for the same
            // company. A state with no account, or with an account of another company, gets empty
            // strings. PRIORIDAD maps 1 to SI and 0 to NO, and any other value gives NULL.
            this.sql = "SELECT RTRIM(E.NUMESTADO) AS NUMESTADO, RTRIM(E.DESESTADO) AS DESESTADO, CASE E.PRIORIDAD WHEN 1 THEN 'SI' WHEN 0 THEN 'NO' END AS PRIORIDAD, RTRIM(U.DESUSUARIO) AS DESUSUARIO,ISNULL(E.CODPLANCUENTA, 0) AS CODPLANCUENTA, ISNULL(RTRIM(CAST((SELECT P.NUMPLANCUENTA FROM PLANCUENTAS P WHERE P.CODEMPRESA = " + EmpCodigo + " AND E.CODPLANCUENTA = P.CODPLANCUENTA) AS VARCHAR(40))),'')  AS NUMPLANCUENTA, ISNULL(RTRIM(CAST((SELECT P.DESPLANCUENTA FROM PLANCUENTAS P WHERE P.CODEMPRESA = " + EmpCodigo + " AND E.CODPLANCUENTA = P.CODPLANCUENTA) AS VARCHAR(40))),'')  AS DESPLANCUENTA, E.CODUSUARIO AS CODUSUARIO, CONVERT(VARCHAR(10), E.FECGRA,103) AS FECGRA FROM ESTADOCHEQUE E, USUARIO U WHERE E.CODUSUARIO = U.CODUSUARIO AND E.CODEMPRESA = " + EmpCodigo;
            this.cmd = new SqlCommand(this.sql, this.cnn);
            this.dar = this.cmd.ExecuteReader();
            try
            {
                // NumReg ends equal to the number of detail rows added and goes to the header's
                // Numero1.
                long NumReg = 0;
                while (this.dar.Read())
                {
                    row = set.Tables["Detalle"].NewRow();
                    row["Campo1"] = this.dar["NUMESTADO"];
                    row["Campo2"] = this.dar["DESESTADO"];
                    row["Campo3"] = this.dar["PRIORIDAD"];
                    row["Campo4"] = this.dar["NUMPLANCUENTA"];
                    row["Campo5"] = this.dar["DESPLANCUENTA"];
                    row["Campo6"] = this.dar["FECGRA"];
                    row["Campo7"] = this.dar["CODUSUARIO"];
                    set.Tables["Detalle"].Rows.Add(row);
                    NumReg++;
                }
                row = set.Tables["Cabecera"].NewRow();
                row["Campo1"] = EmpDescripcion;
                row["Numero1"] = NumReg;
                set.Tables["Cabecera"].Rows.Add(row);
            }
            catch (Exception ex)
            {
                Interaction.MsgBox("Error\r\n" + ex.Message, MsgBoxStyle.OkOnly, null);
            }
            finally
            {
                this.dar.Close();
                this.ser.Cerrar(ref this.cnn);
                this.ser.Cerrar(ref this.cnn);
            }
            return set;
        }
    }
}
