Imports System.IO
Imports System.Xml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Los trabajos de ShopAislado por Principal e ImpresionNueva, sobre filas que insertan las pruebas
Public Class ImpresionNuevaTests

    ''' <summary>
    ''' Runs Principal.main with two queued answers. The first logs in as ADMIN through Acceso. The
    ''' second records the title of the next modal window, checks that it is an MDI container and
    ''' closes it.
    ''' </summary>
    <Fact>
    Public Sub ArrancaConAccesoYAbreStockConLaEmpresa()
        Dim Titulo As String = ""
        EnUI(Sub()
                 Responder(Sub(f)
                               Dim Acceso As Acceso = f
                               Acceso.TextBox1.Text = "ADMIN"
                               Acceso.TextBox2.Text = "admin"
                               Acceso.cmdAceptar.PerformClick()
                           End Sub,
                           Sub(f)
                               Titulo = f.Text
                               Assert.True(f.IsMdiContainer)
                               f.Close()
                           End Sub)
                 Principal.main()
             End Sub)
        ' These checks run after EnUI has joined the UI thread, so the values captured inside are
        ' final.
        Assert.Equal("STOCK TIENDA EJEMPLO", Titulo)
        Assert.Equal(1, Principal.Entrar)
        Assert.Equal("ADMIN", Principal.UsuDescripcionAcceso)
        Assert.Equal("GS", Principal.MONEDA1)
    End Sub

    ''' <summary>
    ''' Adds a company 9 configuration that sets only CODEMPRESA and MONEDA1; loading it must still
    ''' read MONEDA1 and raise exactly one message, which the answer counts.
    ''' </summary>
    <Fact>
    Public Sub UnaConfiguracionConUnNuloAvisaElError()
        Dim Avisos As Integer
        Sql("DELETE FROM CONFIGURACION WHERE CODEMPRESA = 9", "INSERT INTO CONFIGURACION (CODEMPRESA, MONEDA1) VALUES (9, 'DL')")
        Principal.EmpCodigo = 9
        Try
            EnUI(Sub()
                     Responder(Sub(m)
                                   Avisos += 1
                                   m.DialogResult = DialogResult.OK
                               End Sub)
                     Principal.CargarConfiguraciones()
                 End Sub)
        Finally
            ' EmpCodigo goes back to 1 even on failure, because Pantalla, the inserts and the
            ' searches in the other tests work on company 1.
            Principal.EmpCodigo = 1
        End Try
        Assert.Equal("DL", Principal.MONEDA1)
        Assert.Equal(1, Avisos)
    End Sub

    <Fact>
    Public Sub UnaClaveEquivocadaAvisaYSigueEnAcceso()
        Dim Titulo As String = ""
        Dim SigueAbierto As Boolean
        ' Starting at 0 lets the check after the failed attempt show that the attempt did not log
        ' in.
        Principal.Entrar = 0
        EnUI(Sub()
                 Dim Acceso As New Acceso
                 Acceso.Show()
                 ' The answer is queued before the click, because the warning blocks inside
                 ' PerformClick until it is answered.
                 Responder(Sub(m)
                               Titulo = m.Text
                               m.DialogResult = DialogResult.OK
                           End Sub)
                 Acceso.TextBox1.Text = "ADMIN"
                 Acceso.TextBox2.Text = "otra"
                 Acceso.cmdAceptar.PerformClick()
                 SigueAbierto = Acceso.Visible AndAlso Principal.Entrar = 0 AndAlso Acceso.TextBox2.Text = ""
                 Acceso.TextBox2.Text = "admin"
                 ' The correct password sets Entrar to 1 before Acceso closes, so its FormClosed
                 ' handler does not end the test process.
                 Acceso.cmdAceptar.PerformClick()
             End Sub)
        Assert.Equal("Acceso", Titulo)
        Assert.True(SigueAbierto)
        Assert.Equal(1, Principal.Entrar)
        Assert.Equal(1, Principal.UsuNivelAcceso)
    End Sub

    <Fact>
    Public Sub ElMenuAbreLaPantallaDeEtiquetasConSusColores()
        EnUI(Sub()
                 ' IsMdiContainer has to be True before the menu sets the child's MdiParent.
                 Dim Stock As New MDIStock With {.IsMdiContainer = True}
                 Stock.Show()
                 Stock.mnuImpresionNueva.PerformClick()
                 Dim f As ImpresionNueva = Assert.Single(Stock.MdiChildren)
                 Dim Xml As New XmlDocument
                 ' ElriVo.xml beside the test binaries holds the color names expected on the
                 ' screen's corner pickers.
                 Xml.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElriVo.xml"))
                 Assert.Equal(Color.FromName(Xml.SelectSingleNode("//add[@key='ImpresionNuevaColor1']/@value").Value), f.TopLeftColor.Color)
                 Assert.Equal(Color.FromName(Xml.SelectSingleNode("//add[@key='ImpresionNuevaColor2']/@value").Value), f.BottomRightColor.Color)
                 Stock.Close()
             End Sub)
    End Sub

    <Fact>
    Public Sub ElCodigoDeBarraTraeElProductoYSuPrecioPorElIva()
        EnUI(Sub()
                 Dim f = Pantalla()
                 f.TextBox9.Text = "7790001"
                 Disparar(f.TextBox9, "OnValidated", EventArgs.Empty)
                 Assert.Equal("REMERA LISA", f.TextBox10.Text)
                 Assert.Equal(101L, CLng(f.TextBox9.Tag))
                 Assert.Equal({"MEDIANO", "AZUL", "Gs"}, {Campo(f, "DesTalle"), Campo(f, "DesColor"), Campo(f, "NumSimbolo")})
                 ' 1455 times the 1.1 of the IVA row is 1600.5, and the expected price is 1600.
                 Assert.Equal(1600D, Campo(f, "PrecioProducto"))
                 f.TextBox9.Text = "NOEXISTE"
                 ' An unknown code must show the popup message and empty the description box.
                 Disparar(f.TextBox9, "OnValidated", EventArgs.Empty)
                 Assert.Equal("El codigo de producto no existe", f.WinPopup1.WinPopupMensaje)
                 Assert.True(f.WinPopup1.Visible)
                 Assert.Equal("", f.TextBox10.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub EnterEnLaCantidadAgregaLaLineaYSumaElTotal()
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "7790001", "2")
                 Agregar(f, "7790002", "3")
                 Dim d = Detalle(f)
                 ' Skip(1) drops the first column and Where drops null cells, leaving code,
                 ' description, quantity, price 1600, symbol, size and color in that order.
                 Assert.Equal({"7790001", "REMERA LISA", "2", "1600", "Gs", "MEDIANO", "AZUL"}, d.Rows(0).ItemArray.Skip(1).Where(Function(v) Not IsDBNull(v)).Select(Function(v) v.ToString()))
                 Assert.Equal("7790002", d.Rows(1)("Codigo"))
                 ' The total adds the quantities: 2 + 3 = 5.
                 Assert.Equal("5", f.TxtMoneda12.Text)
                 ' Assert.Same requires the grid to be bound to this very DataTable, not a copy.
                 Assert.Same(d, f.dgDetalle.DataSource)
             End Sub)
    End Sub

    ''' <summary>
    ''' Each rejected Agregar is checked through the popup's last message: an empty code, quantity
    ''' 0, an empty quantity, then the same barcode a second time. The detail stays at one line.
    ''' </summary>
    <Fact>
    Public Sub AgregarAvisaSinProductoConCantidadCeroYConCodigoRepetido()
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "", "1")
                 Assert.Equal("Ingrese un Producto", f.WinPopup1.WinPopupMensaje)
                 Agregar(f, "7790001", "0")
                 Assert.Equal("Ingrese la cantidad", f.WinPopup1.WinPopupMensaje)
                 Agregar(f, "7790001", "")
                 Assert.Equal("Ingrese la cantidad", f.WinPopup1.WinPopupMensaje)
                 Agregar(f, "7790001", "1")
                 Agregar(f, "7790001", "4")
                 Assert.Equal("Ya existe este codigo en el detalle", f.WinPopup1.WinPopupMensaje)
                 Assert.Equal(1, Detalle(f).Rows.Count)
             End Sub)
    End Sub

    ''' <summary>
    ''' Fires OnMouseUp as a left click 5 pixels inside the first cell of the given row.
    ''' </summary>
    Private Sub ClicEnLinea(ByVal f As ImpresionNueva, ByVal fila As Integer)
        Dim Celda As Rectangle = f.dgDetalle.GetCellBounds(fila, 0)
        Disparar(f.dgDetalle, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, Celda.X + 5, Celda.Y + 5, 0))
    End Sub

    <Fact>
    Public Sub ElClicEnUnaLineaLaCargaYEnterLaReescribe()
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "7790001", "2")
                 Agregar(f, "7790002", "3")
                 ClicEnLinea(f, 0)
                 Assert.Equal("7790001", f.TextBox9.Text)
                 Assert.Equal("REMERA LISA", f.TextBox10.Text)
                 Assert.Equal("2", f.TxtMoneda3.Text)
                 ' Enter on the loaded line rewrites it instead of adding one, so two rows remain
                 ' and the total becomes 5 + 3 = 8.
                 f.TxtMoneda3.Text = "5"
                 Tecla(f.TxtMoneda3, ChrW(13))
                 Dim d = Detalle(f)
                 Assert.Equal(2, d.Rows.Count)
                 Assert.Equal({"7790001", "5"}, {d.Rows(0)("Codigo"), d.Rows(0)("Cantidad")})
                 Assert.Equal("8", f.TxtMoneda12.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub BorrarConfirmaQuitaLaLineaYRenumera()
        Dim Titulo As String = ""
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "7790001", "2")
                 Agregar(f, "7790002", "3")
                 ClicEnLinea(f, 0)
                 ' Borrar2 asks for confirmation in a window titled Ajuste, which is answered Yes.
                 Responder(Sub(m)
                               Titulo = m.Text
                               m.DialogResult = DialogResult.Yes
                           End Sub)
                 Disparar(f.Borrar2, "OnClick", EventArgs.Empty)
                 Dim d = Detalle(f)
                 Assert.Equal(1, d.Rows.Count)
                 ' The remaining line is renumbered to Lin 1, stored as a Long, and the total
                 ' drops to 3.
                 Assert.Equal({1L, "7790002"}, {d.Rows(0)("Lin"), d.Rows(0)("Codigo")})
                 Assert.Equal("3", f.TxtMoneda12.Text)
             End Sub)
        Assert.Equal("Ajuste", Titulo)
    End Sub

    <Fact>
    Public Sub LimpiarVaciaElDetalle()
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "7790001", "2")
                 f.TextBox9.Text = "7790002"
                 ' Limpiar must empty the detail, blank the code and total boxes and unbind the
                 ' grid, even with a code typed but not added.
                 f.cmdLimpiar.PerformClick()
                 Assert.Equal(0, Detalle(f).Rows.Count)
                 Assert.Equal("", f.TextBox9.Text)
                 Assert.Equal("", f.TxtMoneda12.Text)
                 Assert.Null(f.dgDetalle.DataSource)
             End Sub)
    End Sub

    <Fact>
    Public Sub AsteriscoBuscaElProductoDeLaEmpresa()
        Dim Filas As Integer
        EnUI(Sub()
                 Dim f = Pantalla()
                 Responder(Sub(b)
                               Dim Buscar As BuscarProducto = b
                               ' Setting the text fires TextChanged, which reruns Cargar, so the
                               ' row count read next already reflects the NEGRO filter.
                               Buscar.TextBox1.Text = "NEGRO"
                               Filas = Buscar.dgResultado.Rows.Count
                               ' Elegir on the single match sets DialogResult to OK, which closes
                               ' the search.
                               Buscar.Elegir()
                           End Sub)
                 Tecla(f.TextBox9, "*"c)
                 Assert.Equal("7790002", f.TextBox9.Text)
                 Assert.Equal(102L, CLng(f.TextBox9.Tag))
                 ' The description box joins product, color and size with a dash between spaces.
                 Assert.Equal("MEDIA - NEGRO - UNICO", f.TextBox10.Text)
             End Sub)
        Assert.Equal(1, Filas)
    End Sub

    <Fact>
    Public Sub MasCreaElProductoQueNoExiste()
        EnUI(Sub()
                 Dim f = Pantalla()
                 f.TextBox9.Text = "7790009"
                 Responder(Sub(p)
                               Dim Alta As Producto = p
                               ' The + key must open Producto with Tag 5, which makes cmdGuardar
                               ' close the form after the insert.
                               Assert.Equal(5, Alta.Tag)
                               Alta.TextBox1.Text = "7790009"
                               Alta.TextBox2.Text = "GORRA"
                               Alta.cmdGuardar.PerformClick()
                           End Sub)
                 Tecla(f.TextBox9, "+"c)
                 Assert.Equal("GORRA", f.TextBox10.Text)
                 Assert.Equal(New Funcion.Funcion().Validar_Tabla("CODPRODUCTO", "PRODUCTOS", "CODIGOBARRA", "7790009", 1), CLng(f.TextBox9.Tag))
                 ' 103 is MAX(CODPRODUCTO) + 1 when the 102 inserted by Pantalla is the highest
                 ' code in PRODUCTOS.
                 Assert.Equal(103L, CLng(f.TextBox9.Tag))
             End Sub)
    End Sub

    <Fact>
    Public Sub ImprimirMandaElEplDeCadaEtiquetaAlPuertoDeLaZebra()
        Dim Puerto As String = Path.GetTempFileName()
        ' GetTempFileName creates the file, so deleting it leaves a path that only the printing
        ' writes to; PUERTO_ZEBRA points the output there.
        File.Delete(Puerto)
        Environment.SetEnvironmentVariable("PUERTO_ZEBRA", Puerto)
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "7790001", "2")
                 Agregar(f, "7790002", "1")
                 f.Button1.PerformClick()
             End Sub)
        Dim Epl As String = File.ReadAllText(Puerto)
        ' Each expected label is a block of printer commands: a barcode line with the code, text
        ' lines with the description and the company name, and P1 at the end.
        Dim Etiqueta1 As String = " " & vbLf & "N" & vbLf & "B250,10,0,1B,1,4,30,B,""7790001""" & vbCrLf & "A250,70,0,2,1,1,N,""REMERA LISA""" & vbCrLf & "A250,90,0,2,1,1,N,""Tienda Ejemplo""" & vbCrLf & """" & vbCrLf & "P1" & vbLf
        Dim Etiqueta2 As String = Etiqueta1.Replace("7790001", "7790002").Replace("REMERA LISA", "MEDIA")
        ' Quantity 2 gives two copies of the first label and quantity 1 gives one copy of the
        ' second; platform newlines become LF before comparing.
        Assert.Equal(Etiqueta1 & Etiqueta1 & Etiqueta2, Epl.Replace(Environment.NewLine, vbLf))
    End Sub

    <Fact>
    Public Sub EscConfirmaYTerminaElPrograma()
        Dim Proceso As New Process
        ' The test assembly runs as a separate process under mono, so the End reached from
        ' Salida.Main stops that process and not the test run.
        Proceso.StartInfo = New ProcessStartInfo("mono", """" & GetType(Salida).Assembly.Location & """ salir") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Proceso.Start()
        Dim Salida As String = Proceso.StandardOutput.ReadToEnd()
        Assert.True(Proceso.WaitForExit(60000))
        ' Only the confirmation title is printed; sigue never appears because the process ended
        ' first.
        Assert.Equal("Impresión de Código de Barra", Salida.Trim())
        Assert.Equal(0, Proceso.ExitCode)
    End Sub

    <Fact>
    Public Sub LosColoresSeRepintanYSeGuardanAlCerrar()
        ' Saving the colors rewrites this file, so the Finally restores the original text and
        ' other tests still read the original colors.
        Dim Archivo As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElriVo.xml")
        Dim Original As String = File.ReadAllText(Archivo)
        Try
            EnUI(Sub()
                     Dim f = Pantalla()
                     ' After the screen closes, the file must hold the names Red and Blue under
                     ' the two color keys.
                     f.TopLeftColor.Color = Color.Red
                     f.BottomRightColor.Color = Color.Blue
                     f.Close()
                 End Sub)
            Dim Xml As New XmlDocument
            Xml.Load(Archivo)
            Assert.Equal("Red", Xml.SelectSingleNode("//add[@key='ImpresionNuevaColor1']/@value").Value)
            Assert.Equal("Blue", Xml.SelectSingleNode("//add[@key='ImpresionNuevaColor2']/@value").Value)
        Finally
            File.WriteAllText(Archivo, Original)
        End Try
    End Sub

    <Fact>
    Public Sub MostrarImagenLlenaElDialogoYDevuelveLaImagen()
        Dim Imagen As Image = New Bitmap(4, 4)
        Dim Direccion As String = "/tmp/foto.png"
        Dim Visto As String() = Nothing
        EnUI(Sub()
                 Responder(Sub(d)
                               Dim v As Imagen = d
                               ' Captures what the dialog shows when it opens, before Aceptar
                               ' closes it with OK.
                               Visto = {v.TopLeftColor.Color.Name, v.BottomRightColor.Color.Name, v.Label1.Text, v.Label2.Text, v.TextBox1.Text, v.TextBox2.Text, v.direccionImagen}
                               Assert.Same(Imagen, v.PictureBox1.Image)
                               v.cmdAceptar.PerformClick()
                           End Sub)
                 Principal.MostrarImagen(Color.Red, Color.Blue, "Titulo 1", "Titulo 2", "Texto 1", "Texto 2", Imagen, Direccion)
             End Sub)
        Assert.Equal({"Red", "Blue", "Titulo 1", "Titulo 2", "Texto 1", "Texto 2", "/tmp/foto.png"}, Visto)
        Assert.NotNull(Imagen)
        Assert.Equal("/tmp/foto.png", Direccion)
    End Sub

    <Fact>
    Public Sub ImprimirComprobantePasaLasEtiquetasAlInforme()
        Dim Titulos As New List(Of String)
        EnUI(Sub()
                 Dim f = Pantalla()
                 Agregar(f, "7790001", "2")
                 Agregar(f, "7790002", "1")
                 ' Two answers: the confirmation titled Impresión de Código de Barra is answered
                 ' Yes, then the type name of the next modal window is recorded and that window is
                 ' cancelled.
                 Responder(Sub(m)
                               Titulos.Add(m.Text)
                               m.DialogResult = DialogResult.Yes
                           End Sub,
                           Sub(p)
                               Titulos.Add(p.GetType().Name)
                               p.DialogResult = DialogResult.Cancel
                           End Sub)
                 Disparar(f.cmdImprimir, "OnClick", EventArgs.Empty)
             End Sub)
        Assert.Equal("Impresión de Código de Barra", Titulos(0))
        Assert.Equal(2, Titulos.Count)
        Assert.IsType(Of impEtiqueta5)(Principal.reporte)
        ' The report's data set is read through the private mDatos field of the report base class.
        Dim Datos As DataSet = GetType(CrystalDecisions.CrystalReports.Engine.ReportClass).GetField("mDatos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Principal.reporte)
        ' Campo1 repeats the barcode once per label: twice for quantity 2 and once for quantity 1.
        Assert.Equal({"7790001", "7790001", "7790002"}, Datos.Tables("Detalle").Rows.Cast(Of DataRow).Select(Function(r) r("Campo1").ToString()))
    End Sub
End Class

'Sub Main del ejecutable de pruebas: "salir" abre la pantalla, confirma la salida y pulsa Esc (End cierra el proceso)
Public Module Salida
    Sub Main(ByVal args() As String)
        Dim f = Pantalla()
        ' Printing the title on standard output lets the parent test check which window asked for
        ' confirmation.
        Responder(Sub(d)
                      Console.WriteLine(d.Text)
                      d.DialogResult = DialogResult.Yes
                  End Sub)
        ' ChrW(27) is Esc, sent as a keypress to the form itself.
        Tecla(f, ChrW(27))
        Console.WriteLine("sigue")
    End Sub
End Module
