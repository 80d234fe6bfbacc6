/*
 * Builds three more reports the same way: a branch list, a cash-receipt control and an invoice
 * control. The cash-receipt control breaks each receipt into the invoices it paid and the payment
 * forms used, and the invoice control splits amounts into cash and credit. Each report loads its
 * table layout from a file, runs SQL over the shared cnn, cmd and dar fields, fills Detalle row by
 * row and adds one Cabecera row. The cash-receipt report also opens a second connection, because
 * it runs nested queries while the outer reader is still open.
 */
using Microsoft.VisualBasic;
using System;
using System.Data;
using System.Data.SqlClient;

namespace TalnoTec
{
    public partial class Informes
    {
        /// <summary>
        /// Lists the company's branches with zone and user. When menu is 1, only branch numbers
        /// from desdecodigo to hastacodigo are kept, both ends inclusive; any other menu value
        /// lists them all.
        /// </summary>
        public DataSet InfSucursal(string Direccion, long EmpCodigo, string EmpDescripcion, long SucCodigo, string SucDescripcion, string desdecodigo = "", string hastacodigo = "", long menu = 0)
        {
            DataSet ds = new DataSet();
            DataRow dr;
            ds.ReadXml(Direccion);
            cnn = ser.Abrir();

            sql = "";
            sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(S.DIRECCION) AS DIRECCION, RTRIM(S.TELEFONO) AS TELEFONO, RTRIM(Z.NUMZONA) AS NUMZONA, ";
            sql += "RTRIM(Z.DESZONA) AS DESZONA, CONVERT(VARCHAR(10), S.FECGRA, 103)AS FECGRA, U.DESUSUARIO AS USUARIO  ";
            sql += "FROM SUCURSAL S INNER JOIN ZONA Z ON S.CODZONA = Z.CODZONA INNER JOIN USUARIO U ON S.CODUSUARIO = U.CODUSUARIO ";
            // The company code is written into the SQL as a literal, while the range bounds below
            // are sent as parameters.
            sql += "WHERE S.CODEMPRESA = " + EmpCodigo;

            if (menu == 1)
            {
                sql = sql + " AND S.NUMSUCURSAL >= @desdecodigo AND S.NUMSUCURSAL <= @hastacodigo";
            }

            sql += " ORDER BY S.NUMSUCURSAL";

            try
            {
                cmd = new SqlCommand(sql, cnn);
                if (menu == 1)
                {
                    // Null bounds are sent as empty strings, because a null value would leave the
                    // parameter unset and execution would fail.
                    cmd.Parameters.AddWithValue("@desdecodigo", desdecodigo ?? "");
                    cmd.Parameters.AddWithValue("@hastacodigo", hastacodigo ?? "");
                }
                dar = cmd.ExecuteReader();
                try
                {
                    // Counts the detail rows added; the total goes to the header's Numero1, which
                    // the example program prints.
                    long cantidadRegistro = 0;
                    while (dar.Read())
                    {
                        dr = ds.Tables["Detalle"].NewRow();
                        dr["Campo1"] = dar["NUMSUCURSAL"];
                        dr["Campo2"] = dar["DESSUCURSAL"];
                        dr["Campo3"] = dar["DIRECCION"];
                        dr["Campo4"] = dar["TELEFONO"];
                        dr["Campo7"] = dar["NUMZONA"];
                        dr["Campo8"] = dar["DESZONA"];
                        dr["Campo5"] = dar["USUARIO"];
                        dr["Campo6"] = dar["FECGRA"];
                        ds.Tables["Detalle"].Rows.Add(dr);
                        cantidadRegistro++;
                    }
                    // The header row is added only after the whole reader was consumed, so an
                    // error mid-read leaves Cabecera without rows.
                    dr = ds.Tables["Cabecera"].NewRow();
                    dr["Campo1"] = EmpDescripcion;
                    dr["Numero1"] = cantidadRegistro;
                    ds.Tables["Cabecera"].Rows.Add(dr);
                }
                catch (Exception ex)
                {
                    // Shows the full exception text, and the set is still returned with the rows
                    // added so far.
                    Interaction.MsgBox(ex.ToString());
                }
                finally
                {
                    dar.Close();
                }
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString());
            }
            finally
            {
                // Closes the connection on every path once the try is entered. Failures in ReadXml
                // or Abrir happen before it and reach the caller.
                ser.Cerrar(ref cnn);
            }

            return ds;
        }

        public DataSet infControlCargaMovimientosCaja(string direccion, long empCodigo, string empDescripcion, string desdeCaja, string hastaCaja, string desdeFecha, string hastaFecha, long codMoneda, string moneda, string cotizacion, int canDecimalesInforme, int canDecimalesIngreso, string condiciones)
        {
            DataSet ds = new DataSet();
            DataRow dr;
            ds.ReadXml(direccion);
            cnn = ser.Abrir();
            // A fresh ABD replaces the ser field before the second open. cnn2 is needed because
            // the outer reader keeps cnn busy, and a SqlConnection without MARS cannot run another
            // command while a reader is open on it.
            ser = new BD.ABD();
            cnn2 = ser.Abrir();

            sql = "";
            sql = "SELECT CONVERT(VARCHAR(10), CI.FECINGRESO, 103) AS FECINGRESO, CI.NUMCAJA AS NUMCAJA, RTRIM(C.NUMEROCAJA) AS NUMEROCAJA, CI.CODINGRESO AS CODINGRESO, CI.CODMONEDA AS CODMONEDAINGRESO, ";
            // VUELTO is negated in SQL, so change handed back shows as a negative amount.
            // VUELTOINFORME is the same value multiplied by the receipt's rate.
            sql += "RTRIM(MI.NUMMONEDA) AS NUMMONEDAINGRESO, RTRIM(MI.DESMONEDA) AS DESMONEDAINGRESO, (CI.VUELTO * -1) AS VUELTO, ((CI.VUELTO * CI.COTIZACION1)*-1) AS VUELTOINFORME, CI.COTIZACION1 AS COTIZACION ";
            sql += "FROM CAJAINGRESOS CI, CAJA C, MONEDA MI ";
            sql += "WHERE CI.NUMCAJA = C.NUMCAJA AND CI.CODMONEDA = MI.CODMONEDA AND CI.TIPOINGRESO = 0 AND CI.CODEMPRESA = " + empCodigo + " " + condiciones;
            sql += " ORDER BY CAST(FECINGRESO AS DATETIME), NUMEROCAJA, CODINGRESO ";

            try
            {
                long cantidadRegistro = 0;
                cmd = new SqlCommand();
                cmd.Connection = cnn;
                cmd.CommandText = sql;
                dar = cmd.ExecuteReader();
                // Each pass handles one receipt and runs two nested queries on cnn2, keyed by that
                // receipt's CODINGRESO, which is written into the SQL as a literal.
                while (dar.Read())
                {
                    sql = "";
                    sql = "SELECT CF.CODVENTA AS CODVENTA, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(V.NUMVENTA ) AS NUMVENTA, V.CODMONEDA AS CODMONEDA, ";
                    sql += "RTRIM(MV.NUMMONEDA ) AS NUMMONEDAVENTA, RTRIM(MV.DESMONEDA ) AS DESMONEDAVENTA, V.COTIZACION1 AS COTIZACION, (V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) AS IMPORTE, ";
                    // IMPORTEFACTURAINGRESO takes the invoice total through the invoice rate and
                    // divides by the receipt rate: 50 at rate 4 with a receipt rate of 2 gives
                    // 100.
                    sql += "((V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO)* V.COTIZACION1) AS IMPORTEFACTURA, (((V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO)* V.COTIZACION1)/CI.COTIZACION1) AS IMPORTEFACTURAINGRESO ";
                    sql += "FROM CAJAINGRESOS CI, CAJAFACTURASCOBRADAS CF, VENTAS V, TIPOCOMPROBANTE TC, MONEDA MV ";
                    sql += "WHERE CI.CODINGRESO = CF.CODINGRESO AND CF.CODVENTA = V.CODVENTA AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND V.CODMONEDA = MV.CODMONEDA ";
                    sql += "AND CI.CODINGRESO = " + dar["CODINGRESO"];
                    sql += " ORDER BY NUMVENTA";

                    try
                    {
                        cmd = new SqlCommand();
                        cmd.Connection = cnn2;
                        cmd.CommandText = sql;
                        dar2 = cmd.ExecuteReader();
                        while (dar2.Read())
                        {
                            dr = ds.Tables["Detalle"].NewRow();
                            dr["Campo1"] = dar["FECINGRESO"];
                            dr["Campo2"] = dar["NUMEROCAJA"];
                            dr["Numero1"] = dar["CODINGRESO"];
                            dr["Campo3"] = dar["NUMMONEDAINGRESO"];
                            dr["Campo4"] = dar["DESMONEDAINGRESO"];
                            dr["Numero5"] = dar["COTIZACION"];
                            dr["Numero7"] = dar["VUELTO"];
                            // The change stays unchanged when the receipt is already in codMoneda.
                            // Otherwise it is VUELTOINFORME divided by cotizacion and rounded to
                            // canDecimalesInforme places.
                            if (Convert.ToDouble(codMoneda) == Convert.ToDouble(dar["CODMONEDAINGRESO"].ToString()))
                            {
                                dr["Numero8"] = dar["VUELTO"];
                            }
                            else
                            {
                                dr["Numero8"] = Math.Round(Convert.ToDouble(dar["VUELTOINFORME"]) / Convert.ToDouble(cotizacion), canDecimalesInforme);
                            }
                            dr["Campo5"] = dar2["COMPROBANTE"];
                            dr["Campo6"] = dar2["NUMVENTA"];
                            dr["Campo7"] = dar2["NUMMONEDAVENTA"];
                            dr["Numero6"] = dar2["COTIZACION"];
                            dr["Numero2"] = dar2["IMPORTE"];
                            // Numero3 is taken as is when the invoice and receipt currencies
                            // match. Otherwise it is the converted amount, rounded to whole units
                            // when DECIMALES of the receipt currency in MONEDA reads 0, else to
                            // canDecimalesIngreso places. That lookup is a separate query for
                            // every such row.
                            if (Convert.ToDouble(dar["CODMONEDAINGRESO"]) == Convert.ToDouble(dar2["CODMONEDA"]))
                            {
                                dr["Numero3"] = dar2["IMPORTE"];
                            }
                            else
                            {
                                if (Convert.ToDouble(sentfuncion1.Descripcion_Tabla("DECIMALES", "MONEDA", "CODMONEDA", dar["CODMONEDAINGRESO"].ToString(), empCodigo)) == 0)
                                {
                                    dr["Numero3"] = Math.Round(Convert.ToDouble(dar2["IMPORTEFACTURAINGRESO"]));
                                }
                                else
                                {
                                    dr["Numero3"] = Math.Round(Convert.ToDouble(dar2["IMPORTEFACTURAINGRESO"]), canDecimalesIngreso);
                                }
                            }

                            // Numero4 is the raw amount when the invoice is already in codMoneda.
                            // Otherwise it is IMPORTEFACTURA divided by cotizacion, so 200 with a
                            // cotizacion of 2 gives 100, rounded to canDecimalesInforme places.
                            if (Convert.ToDouble(codMoneda) == Convert.ToDouble(dar2["CODMONEDA"].ToString()))
                            {
                                dr["Numero4"] = dar2["IMPORTE"];
                            }
                            else
                            {
                                dr["Numero4"] = Math.Round(Convert.ToDouble(dar2["IMPORTEFACTURA"]) / Convert.ToDouble(cotizacion), canDecimalesInforme);
                            }
                            dr["Numero10"] = 1;
                            ds.Tables["Detalle"].Rows.Add(dr);
                        }
                    }
                    catch (Exception ex)
                    {

                        // An error in this query is shown, and the loop continues with the payment
                        // forms and then the next receipt.
                        Interaction.MsgBox(ex.ToString());

                    }
                    finally
                    {
                        dar2.Close();
                    }

                    sql = "";
                    // Payment forms follow the same pattern. IMPORTEFORMACOBROINGRESO is the
                    // amount times the form's rate divided by the receipt's rate, and the three
                    // currency comparisons below work as for invoices.
                    sql = "SELECT RTRIM(TF.NUMFORCOBRO ) AS NUMFORCOBRO, CFC.CODMONEDA AS CODMONEDA, RTRIM(MF.NUMMONEDA ) AS NUMMONEDAFORMACOBRO, RTRIM(MF.DESMONEDA ) AS DESMONEDAFORMACOBRO, ";
                    sql += "CFC.COTIZACION1 AS COTIZACION, CFC.IMPORTE AS IMPORTE, (CFC.IMPORTE * CFC.COTIZACION1) AS IMPORTEFORMACOBRO, (CFC.IMPORTE * CFC.COTIZACION1 / CI.COTIZACION1) AS IMPORTEFORMACOBROINGRESO ";
                    sql += "FROM CAJAINGRESOS CI, CAJAFORMACOBRO CFC, TIPOFORMACOBRO TF, MONEDA MF ";
                    sql += "WHERE CI.CODINGRESO = CFC.CODINGRESO AND CFC.CODFORCOBRO = TF.CODFORCOBRO AND CFC.CODMONEDA = MF.CODMONEDA ";
                    sql += "AND CI.CODINGRESO = " + dar["CODINGRESO"];
                    sql += " ORDER BY CODFORMACOBRO";

                    try
                    {
                        cmd = new SqlCommand();
                        cmd.Connection = cnn2;
                        cmd.CommandText = sql;
                        dar2 = cmd.ExecuteReader();
                        while (dar2.Read())
                        {
                            dr = ds.Tables["Detalle"].NewRow();
                            dr["Campo1"] = dar["FECINGRESO"];
                            dr["Campo2"] = dar["NUMEROCAJA"];
                            dr["Numero1"] = dar["CODINGRESO"];
                            dr["Campo3"] = dar["NUMMONEDAINGRESO"];
                            dr["Campo4"] = dar["DESMONEDAINGRESO"];
                            dr["Numero5"] = dar["COTIZACION"];
                            dr["Numero7"] = dar["VUELTO"];
                            if (Convert.ToDouble(codMoneda) == Convert.ToDouble(dar["CODMONEDAINGRESO"].ToString()))
                            {
                                dr["Numero8"] = dar["VUELTO"];
                            }
                            else
                            {
                                dr["Numero8"] = Math.Round(Convert.ToDouble(dar["VUELTOINFORME"]) / Convert.ToDouble(cotizacion), canDecimalesInforme);
                            }
                            dr["Campo5"] = dar2["NUMFORCOBRO"];
                            dr["Campo7"] = dar2["NUMMONEDAFORMACOBRO"];
                            dr["Numero6"] = dar2["COTIZACION"];
                            dr["Numero2"] = dar2["IMPORTE"];
                            if (Convert.ToDouble(dar["CODMONEDAINGRESO"]) == Convert.ToDouble(dar2["CODMONEDA"]))
                            {
                                dr["Numero3"] = dar2["IMPORTE"];
                            }
                            else
                            {
                                if (Convert.ToDouble(sentfuncion1.Descripcion_Tabla("DECIMALES", "MONEDA", "CODMONEDA", dar["CODMONEDAINGRESO"].ToString(), empCodigo)) == 0)
                                {
                                    dr["Numero3"] = Math.Round(Convert.ToDouble(dar2["IMPORTEFORMACOBROINGRESO"]));
                                }
                                else
                                {
                                    dr["Numero3"] = Math.Round(Convert.ToDouble(dar2["IMPORTEFORMACOBROINGRESO"]), canDecimalesIngreso);
                                }
                            }

                            if (Convert.ToDouble(codMoneda) == Convert.ToDouble(dar2["CODMONEDA"].ToString()))
                            {
                                dr["Numero4"] = dar2["IMPORTE"];
                            }
                            else
                            {
                                dr["Numero4"] = Math.Round(Convert.ToDouble(dar2["IMPORTEFORMACOBRO"]) / Convert.ToDouble(cotizacion), canDecimalesInforme);
                            }
                            dr["Numero10"] = 2;
                            ds.Tables["Detalle"].Rows.Add(dr);
                        }
                    }
                    catch (Exception ex)
                    {

                        Interaction.MsgBox(ex.ToString());

                    }
                    finally
                    {
                        dar2.Close();
                    }

                    // This is a flag, not a count. It becomes 1 once any receipt was read, even
                    // one that produced no detail rows, and stays 0 when the outer query returned
                    // nothing.
                    cantidadRegistro = 1;
                }

                dr = ds.Tables["Cabecera"].NewRow();
                dr["Campo1"] = empDescripcion;
                dr["Campo2"] = desdeFecha;
                dr["Campo3"] = hastaFecha;
                dr["Campo4"] = desdeCaja;
                dr["Campo5"] = hastaCaja;
                dr["Campo6"] = moneda;
                dr["Numero1"] = cantidadRegistro;
                dr["Numero2"] = cotizacion;
                ds.Tables["Cabecera"].Rows.Add(dr);
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString());
            }
            finally
            {
                // Closes the outer reader and both connections whatever happened in the loop.
                dar?.Close();
                ser.Cerrar(ref cnn);
                ser.Cerrar(ref cnn2);
            }

            return ds;
        }

        /// <summary>
        /// Lists sales per branch and date, putting each amount in Numero2 for cash sales or in
        /// Numero3 for credit sales. Rows are restricted only by the joins and by condiciones,
        /// which follows the join conditions directly.
        /// </summary>
        public DataSet infControlFacturas(string direccion, long empCodigo, string empDescripcion, string desdeSucursal, string hastaSucursal, string desdeFecha, string hastaFecha, long codMoneda, string moneda, string cotizacion, int canDecimales, string condiciones)
        {
            DataSet ds = new DataSet();
            DataRow dr;
            ds.ReadXml(direccion);
            cnn = ser.Abrir();

            sql = "";
            sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHA, V.NUMVENTA AS NUMERO, ";
            // OBSERVACION is ANULADO for ESTADO 1, NO COBRADO for a cash sale missing from
            // CAJAFACTURASCOBRADAS, and otherwise the client's name. CASE stops at the first true
            // branch, so an annulled sale is never marked NO COBRADO.
            sql += "CASE WHEN V.ESTADO = 1 THEN 'ANULADO' WHEN V.CODVENTA NOT IN(SELECT CODVENTA FROM CAJAFACTURASCOBRADAS) AND V.MODALIDADPAGO = 0 THEN 'NO COBRADO' ELSE RTRIM(CL.APELLIDO ) + ' ' + RTRIM(CL.NOMBRE) END AS OBSERVACION, ";
            // MODALIDADPAGO maps 0 and 1 to text, and any other value gives NULL. The string cast
            // in the loop then throws, ending the report through the outer catch with no header
            // row.
            sql += "CASE V.MODALIDADPAGO WHEN 0 THEN 'CONTADO' WHEN 1 THEN 'CREDITO' END AS MODALIDADPAGO, V.CODMONEDA, (V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) AS IMPORTE, ";
            sql += "((V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO)* V.COTIZACION1) AS IMPORTEINFORME ";
            sql += "FROM VENTAS V, SUCURSAL S, CLIENTES CL ";
            sql += "WHERE V.CODSUCURSAL = S.CODSUCURSAL AND V.CODCLIENTE = CL.CODCLIENTE " + condiciones;
            sql += " ORDER BY NUMSUCURSAL, CAST(V.FECHAVENTA AS DATETIME), NUMVENTA ";

            try
            {
                long cantidadRegistro = 0;
                cmd = new SqlCommand();
                cmd.Connection = cnn;
                cmd.CommandText = sql;
                dar = cmd.ExecuteReader();
                while (dar.Read())
                {
                    dr = ds.Tables["Detalle"].NewRow();
                    dr["Campo1"] = dar["NUMSUCURSAL"];
                    dr["Campo2"] = dar["SUCURSAL"];
                    dr["Campo3"] = dar["FECHA"];
                    dr["Numero1"] = dar["NUMERO"];
                    dr["Campo4"] = dar["OBSERVACION"];
                    if ((string)dar["MODALIDADPAGO"] == "CONTADO")
                    {
                        // A sale already in codMoneda keeps IMPORTE. Otherwise IMPORTEINFORME is
                        // divided by cotizacion and rounded to canDecimales places; the credit
                        // branch below does the same.
                        if (Convert.ToDouble(codMoneda) == Convert.ToDouble(dar["CODMONEDA"].ToString()))
                        {
                            dr["Numero2"] = dar["IMPORTE"];
                        }
                        else
                        {
                            dr["Numero2"] = Math.Round(Convert.ToDouble(dar["IMPORTEINFORME"]) / Convert.ToDouble(cotizacion), canDecimales);
                        }
                    }
                    else
                    {
                        if (Convert.ToDouble(codMoneda) == Convert.ToDouble(dar["CODMONEDA"].ToString()))
                        {
                            dr["Numero3"] = dar["IMPORTE"];
                        }
                        else
                        {
                            dr["Numero3"] = Math.Round(Convert.ToDouble(dar["IMPORTEINFORME"]) / Convert.ToDouble(cotizacion), canDecimales);
                        }
                    }

                    ds.Tables["Detalle"].Rows.Add(dr);
                    // The header's Numero1 is again a 0/1 flag for whether any sale was read, not
                    // a row count.
                    cantidadRegistro = 1;
                }

                dr = ds.Tables["Cabecera"].NewRow();
                dr["Campo1"] = empDescripcion;
                dr["Campo2"] = desdeSucursal;
                dr["Campo3"] = hastaSucursal;
                dr["Campo4"] = desdeFecha;
                dr["Campo5"] = hastaFecha;
                dr["Campo6"] = moneda;
                dr["Numero1"] = cantidadRegistro;
                dr["Numero2"] = cotizacion;
                ds.Tables["Cabecera"].Rows.Add(dr);
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString());
            }
            finally
            {
                dar?.Close();
                ser.Cerrar(ref cnn);
                ser.Cerrar(ref cnn2);
            }

            return ds;
        }

    }
}
