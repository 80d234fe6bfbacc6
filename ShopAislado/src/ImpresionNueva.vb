Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports CrystalDecisions.CrystalReports.Engine
''' <summary>
''' Label-entry form: each product line picked by barcode goes into the detDetalle DataTable, shown
''' in dgDetalle, and is printed either through the Crystal label reports or as raw command text
''' sent straight to a printer device.
''' </summary>
Public Class ImpresionNueva
   Inherits System.Windows.Forms.Form

   Dim objFuncion As New Funcion.Funcion
   Dim Cadenas As New Funcion.Cadenas
   Dim Color1 As String
   Dim Color2 As String
   ''' <summary>
   ''' One-based position of the grid row being edited or about to be deleted, copied from the row's
   ''' Lin column; 0 means no row is selected.
   ''' </summary>
   Dim Linea As Integer
   Dim CargarDatos As Boolean = True
   ''' <summary>
   ''' Entry mode: 0 means the fields describe a new line to append, and 2 means they edit row
   ''' Linea. CargarLinea sets 2, and MakeDataSet and EliminarDetalle set it back to 0.
   ''' </summary>
   Dim EstadoDetalle As Integer
   Dim dtCodigo As DataTable
   Dim dtDescripcion As DataTable
   ''' <summary>
   ''' In-memory detail table that backs the grid, the totals, the reports and the direct printer
   ''' output. It is created once by MakeTable and only ever has its rows cleared afterwards.
   ''' </summary>
   Dim detDetalle As DataTable
   Dim dtDatos As DataTable
   Dim dtMoneda As DataTable
   Dim costo As Decimal
   Dim cotiproducto As Decimal
   Dim cotizacion As Decimal
   Dim cantidad As Decimal
   Dim Candecimales As Integer
   Dim Decimales As Integer
   ''' <summary>
   ''' Passed to Informes.ImpEtiqueta together with the detail rows when a Crystal label report is
   ''' built.
   ''' </summary>
   Public Telefono As String
   Dim codSucursalPertenece As Long
   ''' <summary>
   ''' Price of the product currently typed in TextBox9, already multiplied by the IVA coefficient
   ''' and rounded by TextBox9_Validated. It is copied into the Precio column by MakeDataSet.
   ''' </summary>
   Dim PrecioProducto As Decimal
   Dim NumMone As String
   ''' <summary>
   ''' Currency symbol, size description and colour description of the current product.
   ''' TextBox9_Validated fills them and MakeDataSet copies them into the row.
   ''' </summary>
   Dim NumSimbolo As String
   Dim DesTalle As String
   Dim DesColor As String

   ''' <summary>
   ''' Win32 values passed to CreateFile so the printer device is opened for writing, shared for
   ''' writing, and only if it already exists.
   ''' </summary>
   Public Const GENERIC_WRITE As Integer = &H40000000
   Public Const OPEN_EXISTING As Integer = 3
   Public Const FILE_SHARE_WRITE As Integer = &H2
   ''' <summary>
   ''' Device path opened by Button1_Click, the raw handle CreateFile returns for it, and the result
   ''' of CloseHandle.
   ''' </summary>
   Dim LPTPORT As String
   Dim hPort As Integer
   Dim retval As Integer

   ''' <summary>
   ''' ANSI CreateFileA import; the returned handle is wrapped in a FileStream to write raw text to
   ''' the device.
   ''' </summary>
   Public Declare Ansi Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
   Public Declare Ansi Function CloseHandle Lib "kernel32" Alias "CloseHandle" (ByVal hObject As Integer) As Integer

   ''' <summary>
   ''' Mirrors the Win32 SECURITY_ATTRIBUTES layout so it can be passed ByRef to CreateFile.
   ''' Button1_Click passes Nothing, which leaves the fields at zero.
   ''' </summary>
   Public Structure SECURITY_ATTRIBUTES
      Private nLength As Integer
      Private lpSecurityDescriptor As Integer
      Private bInheritHandle As Integer
   End Structure

#Region "Define los controles"
   Public Sub New()
      ' MakeTable must run before Limpiar, because Limpiar clears detDetalle's rows and would fail
      ' on a table that does not exist. Configuraciones runs after InitializeComponent because it
      ' sets the colour pickers' colours.
      MyBase.New()

      'El Diseñador de Windows Forms requiere esta llamada.
      InitializeComponent()

      'Agregar cualquier inicialización después de la llamada a InitializeComponent()
      MakeTable()
      Limpiar()
      'Llamar y pasarle el Name de el formulario
      Configuraciones()
   End Sub

#End Region

   ''' <summary>
   ''' Keeps the picked colour names in Color1 and Color2 so that _Closing can write them back to
   ''' the configuration file. The refresh repaints the gradient with the new colours.
   ''' </summary>
   Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
      Me.Refresh()

      ' éstas usando propiedades para no tocar el Xml
      Color1 = TopLeftColor.Color.Name.ToString

      Color2 = BottomRightColor.Color.Name.ToString

   End Sub

   ''' <summary>
   ''' Paints the whole client area with a diagonal gradient running from TopLeftColor to
   ''' BottomRightColor. Any drawing error is swallowed so painting never raises, and the brush is
   ''' disposed in Finally.
   ''' </summary>
   Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
      'NO COMENTAR AL USAR EL PGM
      Dim Brocha As Brush
      Try
         Brocha = New _
            Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
                                          TopLeftColor.Color, _
                                          BottomRightColor.Color, _
                                          Drawing2D.LinearGradientMode.ForwardDiagonal)
         e.Graphics.FillRectangle(Brocha, Me.ClientRectangle)
      Catch
         'error
      Finally
         If Not Brocha Is Nothing Then
            Brocha.Dispose()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' The grid style is rebuilt on every resize; errors from MakeDataStyle are ignored before the
   ''' form repaints.
   ''' </summary>
   Private Sub _Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
      'NO COMENTAR AL USAR EL PGM
      Try

         MakeDataStyle()
      Catch ex As Exception
      End Try
      Me.Refresh()
   End Sub


   ''' <summary>
   ''' Reads ElriVo.xml from the folder of the running assembly and looks for add entries under
   ''' configuration/Usuario. Their keys are the form's Name plus Color1 or Color2; for a form named
   ''' ImpresionNueva these are ImpresionNuevaColor1 and ImpresionNuevaColor2. Each value is turned
   ''' into a colour with Color.FromName.
   ''' </summary>
   Private Sub Configuraciones()
      Dim ruta As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()

      Dim AppPath As String = ruta.Location
      Dim archivoconfig As String = AppPath
      archivoconfig = Path.GetDirectoryName(AppPath)
      Dim xmlArchivoconfig As New FileInfo(archivoconfig & "\ElriVo.xml")

      Dim Xml As XmlDocument
      Dim valueNode As XmlNode

      Xml = New XmlDocument()
      ' With no resolver, loading the document does not fetch any external resource it refers to.
      Xml.XmlResolver = Nothing
      Xml.Load(xmlArchivoconfig.FullName)

      For Each valueNode In Xml("configuration").Item("Usuario")
         If valueNode.Name = "add" Then
            If valueNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
               TopLeftColor.Color = Color.FromName(valueNode.Attributes.GetNamedItem("value").Value.ToString)
            End If
            If valueNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
               BottomRightColor.Color = Color.FromName(valueNode.Attributes.GetNamedItem("value").Value.ToString)
            End If
         End If
      Next
   End Sub

   ''' <summary>
   ''' Texto must run first, because it creates the lookup tables and hooks the Escape handler. The
   ''' third label layout is then the default before Nuevo resets the entry fields.
   ''' </summary>
   Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Texto()
      RadioButton3.Checked = True
      Nuevo()

   End Sub

   ''' <summary>
   ''' Writes the colour names kept by ColorChanged back into the matching Color1 and Color2 entries
   ''' of ElriVo.xml and saves the file. Keys that are not already present are not added.
   ''' </summary>
   Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
      Dim ruta As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
      Dim AppPath As String = ruta.Location
      Dim archivoconfig As String = AppPath
      archivoconfig = Path.GetDirectoryName(AppPath)
      Dim xmlArchivoconfig As New FileInfo(archivoconfig & "\ElriVo.xml")
      Dim Xml As XmlDocument
      Dim valueNode As XmlNode
      Xml = New XmlDocument()
      Xml.XmlResolver = Nothing
      Xml.Load(xmlArchivoconfig.FullName)

      For Each valueNode In Xml("configuration").Item("Usuario")
         If valueNode.Name = "add" Then
            If valueNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
               valueNode.Attributes.GetNamedItem("value").Value = Color1
            End If
            If valueNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
               valueNode.Attributes.GetNamedItem("value").Value = Color2
            End If
         End If
      Next
      Xml.Save(xmlArchivoconfig.FullName)
   End Sub

#Region "Controles varios"
   Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
      ' Escape (27) asks for confirmation and then ends the whole application with End, not just
      ' this form.
      Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
      If KeyAscii = 27 Then
         If MsgBox("¿Desea cancelar la carga y Salir?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Impresión de Código de Barra") = MsgBoxResult.Yes Then
            End
         End If
      End If
   End Sub
#End Region
   ''' <summary>
   ''' Resets the form to an empty order: clears the entry fields, every detail row, the grid
   ''' binding and style, and the total box. It then returns to add mode so the next line is
   ''' appended.
   ''' </summary>
   Public Sub Limpiar()

      TextBox9.Text = ""
      TextBox10.Text = ""
      detDetalle.Rows.Clear()

      dgDetalle.TableStyles.Clear()
      dgDetalle.DataSource = Nothing
      TxtMoneda2.Text = ""
      TxtMoneda3.Text = ""
      TxtMoneda4.Text = ""
      TxtMoneda12.Text = ""
      TxtMoneda15.Text = ""
      TxtMoneda18.Text = ""


      EstadoDetalle = 0
      limpiarDetalle()

      TextBox9.Focus()

   End Sub



#Region "Limpiar DataBind"
   Private Sub LimpiarDatabinds()
      TextBox9.DataBindings.Clear()
      TextBox10.DataBindings.Clear()
   End Sub

   Private Sub LimpiarDatabindsMoneda()
      TxtMoneda2.DataBindings.Clear()
      TxtMoneda3.DataBindings.Clear()
      TxtMoneda4.DataBindings.Clear()
      TxtMoneda12.DataBindings.Clear()
      TxtMoneda15.DataBindings.Clear()
      TxtMoneda18.DataBindings.Clear()
   End Sub
#End Region

#Region "Limpiar Controles"


   ''' <summary>
   ''' Clears only the product, description and quantity fields of the current line and brings
   ''' Volcar1 forward. The detail table and the total are left untouched.
   ''' </summary>
   Private Sub limpiarDetalle()
      Volcar1.BringToFront()
      Volcar2.SendToBack()

      TextBox9.Text = ""
      TextBox10.Text = ""
      TxtMoneda3.Text = ""
      TxtMoneda4.Text = ""

   End Sub


#End Region

#Region "Textos"
   ''' <summary>
   ''' Creates the three lookup tables and labels the entry fields. It hides the currency boxes this
   ''' form does not use, sets the quantity box's decimal places from Principal, and attaches Salir
   ''' to the form's KeyPress.
   ''' </summary>
   Private Sub Texto()
      dtCodigo = New DataTable("CODIGO")
      dtDescripcion = New DataTable("DESCRIPCION")
      dtDatos = New DataTable("PRODUCTO")

      Label8.Text = "Producto*"

      Label10.Text = "Cantidad"

      Label18.Text = "Total"
      TxtMoneda3.TxtMonedaDecimales = Principal.CANDECIMALESCANTIDAD

      TxtMoneda2.Visible = False
      TxtMoneda15.Visible = False
      TxtMoneda18.Visible = False
      TxtMoneda4.Visible = False

      Label18.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
      TxtMoneda12.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)

      AddHandler KeyPress, AddressOf Salir
   End Sub
#End Region

#Region "Habilitar / Deshabilitar Botones Cliente"
   ''' <summary>
   ''' HabilitarBotones hides the four image buttons and DeshabilitarBotones shows them; the names
   ''' are used exactly as they stand.
   ''' </summary>
   Public Sub HabilitarBotones()
      Volcar1.Visible = False
      Volcar2.Visible = False
      Borrar1.Visible = False
      Borrar2.Visible = False

   End Sub
   Public Sub DeshabilitarBotones()
      Volcar1.Visible = True
      Volcar2.Visible = True
      Borrar1.Visible = True
      Borrar2.Visible = True
   End Sub
#End Region

   ''' <summary>
   ''' Putting agregarNuevoDetalle() into txtFocus means the next time txtFocus gets focus,
   ''' txtFocus_GotFocus starts a fresh line.
   ''' </summary>
   Private Sub Nuevo()
      Limpiar()
      txtFocus.Text = "agregarNuevoDetalle()"
      DeshabilitarBotones()
   End Sub

   Private Sub Imprimir()
      ImprimirComprobante()
   End Sub

   ''' <summary>
   ''' After confirmation, fills a Crystal label report from detDetalle and prints it on the printer
   ''' chosen in PrintDialog. RadioButton1 selects impEtiqueta7, RadioButton2 impEtiqueta6 and
   ''' RadioButton3 impEtiqueta5. The report is kept in Principal.reporte.
   ''' </summary>
   Private Sub ImprimirComprobante()
      If MsgBox("¿Desea imprimir los Códigos ingresados?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Impresión de Código de Barra") = MsgBoxResult.Yes Then
         Dim Path As Funcion.Sistema = New Funcion.Sistema
         Dim Informes As New TalnoTec.Informes
         Dim VerInformes As New VerInformes
         Dim AppPath As String
         AppPath = Path.AppPath(False)
         Dim DirectorioEnUso As String
         Try
            ' When the application path ends in bin, the last four characters (the backslash and
            ' bin) are cut off. For example, C:\App\bin becomes C:\App, so the schema is looked
            ' for at C:\App\DsBalance.xsd.
            DirectorioEnUso = AppPath.Substring(AppPath.Length - 3, 3)
            If DirectorioEnUso = "bin" Then
               AppPath = AppPath.Substring(0, AppPath.Length - 4)
            End If
         Finally
         End Try
         AppPath = AppPath + "\DsBalance.xsd"
         Dim Vista As New VerInformes
         If RadioButton1.Checked = True Then
            Principal.reporte = New impEtiqueta7
            ' The PrintDocument only gives the dialog something to configure. The report itself is
            ' sent by PrintToPrinter to the printer name the user picked, as one uncollated copy
            ' with the page range 0 to 0.
            Dim Documento As New PrintDocument
            Principal.reporte.SetDataSource(Informes.ImpEtiqueta(detDetalle, Telefono, AppPath))
            PrintDialog1 = New PrintDialog
            PrintDialog1.Document = Documento
            PrintDialog1.AllowSomePages = True

            If PrintDialog1.ShowDialog = DialogResult.OK Then
               Principal.reporte.PrintOptions.PrinterName = PrintDialog1.PrinterSettings.PrinterName
               Principal.reporte.PrintToPrinter(1, False, 0, 0)
            End If
         End If
         If RadioButton2.Checked = True Then
            Principal.reporte = New impEtiqueta6
            Dim Documento As New PrintDocument
            Principal.reporte.SetDataSource(Informes.ImpEtiqueta(detDetalle, Telefono, AppPath))
            PrintDialog1 = New PrintDialog
            PrintDialog1.Document = Documento
            PrintDialog1.AllowSomePages = True

            If PrintDialog1.ShowDialog = DialogResult.OK Then
               Principal.reporte.PrintOptions.PrinterName = PrintDialog1.PrinterSettings.PrinterName
               Principal.reporte.PrintToPrinter(1, False, 0, 0)
            End If
         End If
         If RadioButton3.Checked = True Then
            Principal.reporte = New impEtiqueta5
            Dim Documento As New PrintDocument

            Principal.reporte.SetDataSource(Informes.ImpEtiqueta(detDetalle, Telefono, AppPath))
            PrintDialog1 = New PrintDialog
            PrintDialog1.Document = Documento
            PrintDialog1.AllowSomePages = True

            If PrintDialog1.ShowDialog = DialogResult.OK Then
               Principal.reporte.PrintOptions.PrinterName = PrintDialog1.PrinterSettings.PrinterName
               Principal.reporte.PrintToPrinter(1, False, 0, 0)
            End If


         End If
      End If
   End Sub
   Private Sub cmdImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImprimir.Click
      Imprimir()
   End Sub

   ''' <summary>
   ''' Writing linea and then focusing txtFocus makes txtFocus_GotFocus run agregarDetalle for the
   ''' current fields.
   ''' </summary>
   Private Sub Volcar2_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
      txtFocus.Text = "linea"
      txtFocus.Focus()
   End Sub

   Private Sub Borrar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      EliminarDetalle()
   End Sub

   ''' <summary>
   ''' Mouse hover swaps each pair of images, showing Borrar2 or Volcar2 while the pointer is over
   ''' them and the first image of the pair otherwise.
   ''' </summary>
   Private Sub b_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      Borrar1.Visible = False
      Borrar2.Visible = True
   End Sub

   Private Sub b_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
      Borrar1.Visible = True
      Borrar2.Visible = False
   End Sub

   Private Sub v_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      Volcar1.Visible = False
      Volcar2.Visible = True
   End Sub

   Private Sub v_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
      Volcar1.Visible = True
      Volcar2.Visible = False
   End Sub

   ''' <summary>
   ''' An asterisk (42) opens the product search and copies back the key, barcode and description
   ''' unless the search returned 0. Enter (13) moves to the quantity only when a code was typed. A
   ''' plus sign (43) opens the Producto form with Tag 5 when the typed barcode is not found. Both
   ''' the asterisk and the plus sign are consumed so they never reach the text.
   ''' </summary>
   Private Sub TextBox9_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox9.KeyPress
      Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
      If KeyAscii = 42 Then
         MdBuscador.Buscar_Tabla_Ultimo("PRODUCTOS P LEFT OUTER JOIN TALLE T ON T.NUMTALLE = P.NUMTALLE AND T.CODEMPRESA = P.TAL_CODEMPRESA LEFT OUTER JOIN COLOR C ON P.NUMCOLOR = C.NUMCOLOR", "RTRIM(P.DESPRODUCTO) + ' - ' + ISNULL(RTRIM(C.DESCOLOR),'') + ' - ' + ISNULL(RTRIM(T.DESTALLE),'')", "P.CODPRODUCTO", "P.CODIGOBARRA", "Productos", "P.CODEMPRESA =", "", "", "", "", "", "", "", "", "", "")
         If MdBuscador.Campo_clave_tablas <> 0 Then
            TextBox9.Tag = MdBuscador.Campo_clave_tablas
            TextBox9.Text = MdBuscador.Campo_numero_tablas
            TextBox10.Text = MdBuscador.Campo_descripcion_tablas
         End If
         e.Handled = True
      End If
      If KeyAscii = 13 Then
         If TextBox9.Text.Trim = "" Then
         Else
            TxtMoneda3.Focus()
         End If
      End If
      If KeyAscii = 43 Then
         If objFuncion.Validar_Tabla("CODPRODUCTO", "PRODUCTOS", "CODIGOBARRA", TextBox9.Text, Principal.EmpCodigo) = 0 Then
            Dim f As New Producto
            f.Tag = 5
            f.ShowDialog()
            TextBox9.Tag = f.TextBox1.Tag
            TextBox9.Text = f.TextBox1.Text
            TextBox10.Text = objFuncion.Descripcion_Tabla("DESPRODUCTO", "PRODUCTOS", "CODIGOBARRA", TextBox9.Text, Principal.EmpCodigo)
            f.TextBox1.Focus()
         End If
         e.Handled = True
      End If
      If KeyAscii = 0 Then
         e.Handled = True
      End If
   End Sub

   Private Sub TextBox10_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox10.KeyPress
      Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
      If KeyAscii = 13 Then
         TxtMoneda3.Focus()
      End If
      If KeyAscii = 0 Then
         e.Handled = True
      End If
   End Sub



#Region "KeyPressEventHandler Txtmoneda"
   ''' <summary>
   ''' Enter in the quantity box hands control to txtFocus with linea, and that adds the line.
   ''' </summary>
   Private Sub txtmoneda3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda3.KeyPress
      Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
      If KeyAscii = 13 Then
         txtFocus.Text = "linea"
         txtFocus.Focus()
      End If
      If KeyAscii = 0 Then
         e.Handled = True
      End If

   End Sub
#End Region

#Region "KeyDownEventHandler Textbox"
   Private Sub TextBox9_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox9.KeyDown
      Select Case e.KeyCode
         Case Keys.Up
            TextBox9.Focus()
         Case Keys.Down
            TxtMoneda3.Focus()
      End Select
   End Sub

   Private Sub TextBox10_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox10.KeyDown
      Select Case e.KeyCode
         Case Keys.Up
            TextBox9.Focus()
         Case Keys.Down
            TxtMoneda3.Focus()
      End Select
   End Sub

#End Region

#Region "KeyDownEventHandler Txtmoneda"
   ''' <summary>
   ''' Up and Down both return focus to the product code box.
   ''' </summary>
   Private Sub txtmoneda3_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda3.KeyDown
      Select Case e.KeyCode
         Case Keys.Up
            TextBox9.Focus()
         Case Keys.Down
            TextBox9.Focus()
      End Select
   End Sub

#End Region

#Region "Validated Textbox"
   ''' <summary>
   ''' Runs when focus leaves the code box. It first normalises the code by turning apostrophes into
   ''' dashes and then dashes into slashes, so 12'3 becomes 12/3. It then resolves the product key,
   ''' its size and colour descriptions, and its price with IVA applied. Finally it rejects a code
   ''' already present in the detail, except the row being edited in mode 2.
   ''' </summary>
   Private Sub TextBox9_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox9.Validated
      If TextBox9.Text = "" Then
         limpiarDetalle()
      Else
         TextBox9.Text = TextBox9.Text.Replace("'", "-")
         TextBox9.Text = Cadenas.Reemplazar(TextBox9.Text, "'", "-")
         TextBox9.Text = TextBox9.Text.Replace("-", "/")
         TextBox9.Text = Cadenas.Reemplazar(TextBox9.Text, "-", "/")
         TextBox9.Tag = objFuncion.Validar_Tabla("CODPRODUCTO", "PRODUCTOS", "CODIGOBARRA", TextBox9.Text, Principal.EmpCodigo)

         Dim numtalle As String = objFuncion.Descripcion_Tabla("NUMTALLE", "PRODUCTOS", "CODPRODUCTO", TextBox9.Tag, Principal.EmpCodigo)
         DesTalle = objFuncion.Descripcion_Tabla("DESTALLE", "TALLE", "NUMTALLE", numtalle, Principal.EmpCodigo)
         Dim numcolor As String = objFuncion.Descripcion_Tabla("NUMCOLOR", "PRODUCTOS", "CODPRODUCTO", TextBox9.Tag, Principal.EmpCodigo)
         DesColor = objFuncion.Descripcion_Tabla("DESCOLOR", "COLOR", "NUMCOLOR", numcolor, Principal.EmpCodigo)

         ' The price and the IVA coefficient are read through Descripcion_Tabla with hand-built
         ' condition fragments for this product and company. The currency comes from the PRECIO
         ' row with CODPRIORIDAD 1.
         Dim tipocliente As String = objFuncion.Validar_Tabla("CODTIPOCLIENTE", "TIPOCLIENTE", "NUMTIPOCLIENTE = '2' OR NUMTIPOCLIENTE ", "DET", Principal.EmpCodigo)
         PrecioProducto = objFuncion.Descripcion_Tabla("'') AS NADA,ISNULL(P.PRECIOVENTA,0", "PRECIO P", "P.CODPRODUCTO = " & TextBox9.Tag & "  AND CODEMPRESA = " & Principal.EmpCodigo & " --------", "MARCOS(", 1)
         Dim Codiva As Long = objFuncion.Validar_Tabla("CODIVA", "PRODUCTOS", "CODPRODUCTO", TextBox9.Tag, Principal.EmpCodigo)
         Dim Coef As Decimal = objFuncion.Descripcion_Tabla("'') AS NADA,ISNULL(I.COHEFICIENTE,0", "IVA I", "I.CODIVA = " & Codiva & "  AND CODEMPRESA = " & Principal.EmpCodigo & " --------", "MARCOS(", 1)
         Dim CodMoneda As Long = objFuncion.Validar_Tabla("CODMONEDA", "PRECIO", "CODPRIORIDAD = 1 AND CODPRODUCTO", TextBox9.Tag, Principal.EmpCodigo)
         NumMone = objFuncion.Descripcion_Tabla("NUMMONEDA", "MONEDA", "CODMONEDA", CodMoneda, Principal.EmpCodigo)
         NumSimbolo = objFuncion.Descripcion_Tabla("SIMBOLO", "MONEDA", "CODMONEDA", CodMoneda, Principal.EmpCodigo)


         ' DL prices keep two decimals and other currencies are rounded to a whole number, both
         ' with Decimal's default round-half-to-even. For example, 50.5 × 1.21 = 61.105 gives
         ' 61.10 for DL and 61 otherwise.
         If NumMone = "DL" Then
            PrecioProducto = Math.Round(PrecioProducto * Coef, 2)
         Else
            PrecioProducto = Math.Round(PrecioProducto * Coef)
         End If

         ' A product key of 0 means the barcode was not found, so the line is cleared and the user
         ' types again.
         If Val(TextBox9.Tag) <> 0 Then
            TextBox10.Text = objFuncion.Descripcion_Tabla("DESPRODUCTO", "PRODUCTOS", "CODIGOBARRA", TextBox9.Text, Principal.EmpCodigo)
            Dim i As Integer
            For i = 1 To detDetalle.Rows.Count
               If EstadoDetalle = 2 And i <> Linea Then
                  If detDetalle.Rows(i - 1)("codigo") = TextBox9.Text Then
                     Mensaje("Ya existe este codigo en el detalle...!")
                     TextBox9.Focus()
                     Exit Sub
                  End If
               Else
                  If EstadoDetalle = 0 Then
                     If detDetalle.Rows(i - 1)("codigo") = TextBox9.Text Then
                        Mensaje("Ya existe este codigo en el detalle...!")
                        TextBox9.Focus()
                        Exit Sub
                     End If
                  End If
               End If
            Next
         Else
            Mensaje("El codigo de producto no existe")
            limpiarDetalle()
            TextBox9.Focus()
         End If
      End If
   End Sub

   ''' <summary>
   ''' Converts the quantity text but keeps nothing; agregarDetalle reads TxtMoneda3 again when the
   ''' line is added.
   ''' </summary>
   Private Sub TxtMoneda3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtMoneda3.Validated
      Dim cantidades As Decimal
      If TxtMoneda3.Text = "" Then
      Else
         cantidades = TxtMoneda3.Text
      End If

      Exit Sub

   End Sub
   Private Sub TxtMoneda19_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim realizados As Decimal
      If TxtMoneda3.Text = "" Then
      Else
         realizados = TxtMoneda3.Text
      End If


      Exit Sub
   End Sub
#End Region

#Region "DataTable"
   ''' <summary>
   ''' Cantidad and Precio are stored as strings. MakeTotales and Button1_Click convert them back to
   ''' numbers when they need a value.
   ''' </summary>
   Private Sub MakeTable()
      detDetalle = New DataTable("detDetalle")
      Dim dcLin As DataColumn = New DataColumn("Lin", GetType(Long))
      Dim dcCodigo As DataColumn = New DataColumn("Codigo", GetType(String))
      Dim dcCodProducto As DataColumn = New DataColumn("CodProducto", GetType(Long))
      Dim dcDescripcion As DataColumn = New DataColumn("Descripcion", GetType(String))
      Dim dcCantidad As DataColumn = New DataColumn("Cantidad", GetType(String))
      Dim dcPrecio As DataColumn = New DataColumn("Precio", GetType(String))
      Dim dcMoneda As DataColumn = New DataColumn("Moneda", GetType(String))
      Dim dcTalle As DataColumn = New DataColumn("Talle", GetType(String))
      Dim dcColor As DataColumn = New DataColumn("Color", GetType(String))


      detDetalle.Columns.Add(dcLin)
      detDetalle.Columns.Add(dcCodigo)
      detDetalle.Columns.Add(dcDescripcion)
      detDetalle.Columns.Add(dcCantidad)
      detDetalle.Columns.Add(dcCodProducto)
      detDetalle.Columns.Add(dcPrecio)
      detDetalle.Columns.Add(dcMoneda)
      detDetalle.Columns.Add(dcTalle)
      detDetalle.Columns.Add(dcColor)

   End Sub


   ''' <summary>
   ''' In edit mode (2) it overwrites row Linea and returns to add mode. Otherwise it appends a row
   ''' whose Lin is the row count plus one; with three rows, the new row gets Lin 4 and sits at
   ''' index 3. This relies on Lin staying 1, 2, 3 and so on, which EliminarDetalle keeps by
   ''' renumbering.
   ''' </summary>
   Private Sub MakeDataSet()
      If EstadoDetalle = 2 Then
         detDetalle.Rows(Linea - 1)("Codigo") = RTrim(TextBox9.Text)
         detDetalle.Rows(Linea - 1)("Descripcion") = TextBox10.Text
         detDetalle.Rows(Linea - 1)("Cantidad") = TxtMoneda3.Text
         detDetalle.Rows(Linea - 1)("Precio") = PrecioProducto
         detDetalle.Rows(Linea - 1)("Moneda") = NumSimbolo
         detDetalle.Rows(Linea - 1)("Talle") = DesTalle
         detDetalle.Rows(Linea - 1)("Color") = DesColor

         Linea = 0
         EstadoDetalle = 0
      Else
         Dim newRow As DataRow
         Dim rowId As Integer
         rowId = detDetalle.Rows.Count + 1
         newRow = detDetalle.NewRow()
         newRow("Lin") = rowId
         detDetalle.Rows.Add(newRow)
         detDetalle.Rows(rowId - 1)("Codigo") = RTrim(TextBox9.Text)
         detDetalle.Rows(rowId - 1)("Descripcion") = TextBox10.Text
         detDetalle.Rows(rowId - 1)("Cantidad") = TxtMoneda3.Text
         detDetalle.Rows(rowId - 1)("Precio") = PrecioProducto
         detDetalle.Rows(rowId - 1)("Moneda") = NumSimbolo
         detDetalle.Rows(rowId - 1)("Talle") = DesTalle
         detDetalle.Rows(rowId - 1)("Color") = DesColor
      End If

      MakeTotales()


   End Sub

#End Region

#Region "DataGridTableStyle"
   ''' <summary>
   ''' The style's MappingName must equal the DataTable's name, detDetalle, or the grid ignores the
   ''' style. Talle, Color and CodProducto have no column style, so they are not shown.
   ''' </summary>
   Private Sub MakeDataStyle()
      Dim TableStyle As New DataGridTableStyle
      TableStyle.MappingName = "detDetalle"
      TableStyle.AlternatingBackColor = Color.LightGray
      TableStyle.AllowSorting = False

      Dim lin As New DataGridTextBoxColumn()
      lin.MappingName = "Lin"
      lin.HeaderText = "Nº"
      lin.Width = 50
      TableStyle.GridColumnStyles.Add(lin)

      Dim cod_producto As New DataGridTextBoxColumn()
      cod_producto.MappingName = "Codigo"
      cod_producto.HeaderText = "Producto"
      cod_producto.Width = 150
      TableStyle.GridColumnStyles.Add(cod_producto)

      Dim descripcion As New DataGridTextBoxColumn()
      descripcion.MappingName = "Descripcion"
      descripcion.HeaderText = ""
      descripcion.Width = 200
      TableStyle.GridColumnStyles.Add(descripcion)


      Dim cantidad As New DataGridTextBoxColumn()
      cantidad.MappingName = "Cantidad"
      cantidad.HeaderText = "Cantidad"
      cantidad.Width = 100
      cantidad.Alignment = HorizontalAlignment.Right
      TableStyle.GridColumnStyles.Add(cantidad)


      Dim precio As New DataGridTextBoxColumn()
      precio.MappingName = "Precio"
      precio.HeaderText = "Precio"
      precio.Width = 100
      precio.Alignment = HorizontalAlignment.Right
      TableStyle.GridColumnStyles.Add(precio)


      Dim moneda As New DataGridTextBoxColumn()
      moneda.MappingName = "Moneda"
      moneda.HeaderText = "Moneda"
      moneda.Width = 100
      moneda.Alignment = HorizontalAlignment.Right
      TableStyle.GridColumnStyles.Add(moneda)


      TableStyle.SelectionBackColor = Color.PaleGreen

      dgDetalle.ReadOnly = True
      dgDetalle.TableStyles.Clear()
      dgDetalle.TableStyles.Add(TableStyle)
   End Sub

#End Region

#Region "Detalle"
   Public Sub agregarNuevoDetalle()
      limpiarDetalle()
      TextBox9.Focus()
   End Sub

   ''' <summary>
   ''' Loads row Linea back into the entry fields and switches to edit mode, so the next add
   ''' replaces that row instead of appending. Rows are selected with 1-based Linea values, hence
   ''' the minus one.
   ''' </summary>
   Private Sub CargarLinea()

      TextBox9.Text = detDetalle.Rows(Linea - 1)("Codigo")
      TextBox9.Tag = detDetalle.Rows(Linea - 1)("CodProducto")
      TextBox10.Text = detDetalle.Rows(Linea - 1)("Descripcion")
      TxtMoneda3.TextoSQL(CDec(detDetalle.Rows(Linea - 1)("Cantidad")))
      MakeTotales()
      TextBox9.Focus()
      EstadoDetalle = 2
   End Sub

   ''' <summary>
   ''' Refuses an empty code or a quantity that is not numeric or is zero, and a code already used
   ''' by another row. Then it writes the row, rebuilds the grid style, clears the fields, and moves
   ''' the grid cursor to the last row.
   ''' </summary>
   Public Sub agregarDetalle()

      If TextBox9.Text.Length = 0 Then
         Mensaje("Ingrese un Producto")
         TextBox9.Focus()
         Exit Sub
      ElseIf Not IsNumeric(TxtMoneda3.Text) Then
         Mensaje("Ingrese la cantidad")
         ' Setting txtFocus to nolimpia makes txtFocus_GotFocus skip agregarNuevoDetalle, so the
         ' typed product stays in place while the user fixes the quantity.
         txtFocus.Text = "nolimpia"
         TxtMoneda3.Focus()
         Exit Sub
      ElseIf CDec(TxtMoneda3.Text) = 0 Then
         Mensaje("Ingrese la cantidad")
         txtFocus.Text = "nolimpia"
         TxtMoneda3.Focus()
         Exit Sub
      End If

      Dim i As Long
      For i = 1 To detDetalle.Rows.Count
         If EstadoDetalle = 2 And i <> Linea Then
            If detDetalle.Rows(i - 1)("codigo") = TextBox9.Text Then
               Mensaje("Ya existe este codigo en el detalle")
               TextBox9.Focus()
               Exit Sub
            End If
         Else
            If EstadoDetalle = 0 Then
               If detDetalle.Rows(i - 1)("codigo") = TextBox9.Text Then
                  Mensaje("Ya existe este codigo en el detalle")
                  TextBox9.Focus()
                  Exit Sub
               End If
            End If
         End If

      Next


      MakeDataSet()
      MakeDataStyle()
      limpiarDetalle()

      If detDetalle.Rows.Count <= 0 Then

         dgDetalle.TableStyles.Clear()
         dgDetalle.DataSource = Nothing
      Else


         dgDetalle.DataSource = detDetalle
         Dim UltimaFila As Integer
         Dim CeldaActiva As DataGridCell
         UltimaFila = detDetalle.Rows.Count - 1
         CeldaActiva = New DataGridCell(UltimaFila, 0)
         dgDetalle.CurrentCell = CeldaActiva
      End If
   End Sub

   ''' <summary>
   ''' Deletes row Linea after confirmation. These rows are never accepted, so Delete removes them
   ''' from the collection at once; the remaining rows are then renumbered. For example, deleting
   ''' Lin 2 out of four rows leaves Lin values 1, 2 and 3.
   ''' </summary>
   Private Sub EliminarDetalle()
      If Linea <> 0 Then
         If MsgBox("¿Desea eliminar este detalle?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Ajuste") = MsgBoxResult.Yes Then
            Dim lin As Integer

            lin = Linea - 1
            ' Linea is reset before the delete, so a failed delete still leaves no row selected.
            Linea = 0
            Try
               detDetalle.Rows(lin).Delete()
            Catch ex As Exception
               Mensaje("Seleccione una linea!")
            End Try


            For lin = 0 To detDetalle.Rows.Count - 1
               detDetalle.Rows(lin)("Lin") = lin + 1
            Next
            EstadoDetalle = 0
            MakeTotales()
         Else
            dgDetalle.UnSelect(dgDetalle.CurrentRowIndex)
            TextBox9.Focus()
         End If
         limpiarDetalle()
      End If



      If detDetalle.Rows.Count <> 0 Then
         dgDetalle.DataSource = detDetalle
         Dim UltimaFila As Integer
         Dim CeldaActiva As DataGridCell
         UltimaFila = detDetalle.Rows.Count - 1
         CeldaActiva = New DataGridCell(UltimaFila, 0)
         dgDetalle.CurrentCell = CeldaActiva
      Else
         dgDetalle.TableStyles.Clear()
         dgDetalle.DataSource = Nothing
      End If
      TextBox9.Focus()
   End Sub
   ''' <summary>
   ''' Hit-tests the click and reads the Lin value in column 0 of that grid row into Linea, then
   ''' loads the row for editing. A click outside any data row makes the lookup throw, and the
   ''' exception is swallowed so nothing changes.
   ''' </summary>
   Private Sub dgDetalle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDetalle.MouseUp
      Try

         Dim myGrid As DataGrid = DirectCast(sender, DataGrid)
         Dim myHti As DataGrid.HitTestInfo = myGrid.HitTest(e.X, e.Y)
         Linea = dgDetalle.Item(myHti.Row, 0)
         dgDetalle.Select(myHti.Row)
         CargarLinea()

      Catch
         'error
      Finally
      End Try
   End Sub

   Private Sub dgDetalle_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDetalle.Scroll
      TextBox9.Focus()
   End Sub

   ''' <summary>
   ''' Adds up the Cantidad strings of every row as Decimal and shows the sum in TxtMoneda12; for
   ''' example, 2 and 3.5 give 5.5. An empty table gives 0.
   ''' </summary>
   Private Sub MakeTotales()
      Dim i As Integer
      Dim Cantidades As Decimal
      Dim TotalCantidades As Decimal
      For i = 1 To detDetalle.Rows.Count
         Cantidades = detDetalle.Rows(i - 1)("Cantidad")
         TotalCantidades += Cantidades
      Next
      TxtMoneda12.Text = TotalCantidades
      TxtMoneda12.TextoSQL(TxtMoneda12.Text)
   End Sub

   ''' <summary>
   ''' txtFocus works as a small command slot whose text says what to do on focus. With linea, the
   ''' text is changed before agregarDetalle runs, so the second test also fires and clears the
   ''' fields for the next line. If agregarDetalle has written nolimpia instead, the second test
   ''' fails and the fields are kept.
   ''' </summary>
   Private Sub txtFocus_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFocus.GotFocus
      If txtFocus.Text = "linea" Then
         txtFocus.Text = "agregarNuevoDetalle()"
         agregarDetalle()
         TextBox9.Focus()
      End If
      If txtFocus.Text = "agregarNuevoDetalle()" Then
         agregarNuevoDetalle()
         TextBox9.Focus()
      End If
      If txtFocus.Text = "nolimpiar" Then
         TextBox9.Focus()
      End If
   End Sub
#End Region

#Region "Controles Botones"

   Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
      Limpiar()
   End Sub


#End Region

#Region "Controles de imagen"

   Private Sub Volcar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Volcar2.Click
      txtFocus.Text = "linea"
      txtFocus.Focus()
   End Sub

   Private Sub Borrar2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Borrar2.Click
      EliminarDetalle()

   End Sub

#End Region

#Region "BuscarProducto"
   ''' <summary>
   ''' Passes the table and field names to BuscarProducto through Principal's shared fields and
   ''' shows the dialog modally. The chosen key goes into MdBuscador.Campo_clave_tablas, which stays
   ''' 0 if the dialog is not accepted.
   ''' </summary>
   Public Sub buscar_tabla(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal orden As Long = 0)
      Dim f As New BuscarProducto
      MdBuscador.Campo_clave_tablas = 0
      Principal.CodigoBus = nombre_campo_codigo
      Principal.NumCodigoBus = nombre_campo_numcodigo
      Principal.DescripcionBus = nombre_campo_descripcion
      Principal.NombretablaBus = nombre_tabla

      f.Text = nombre_tabla
      f.ShowDialog()
      If f.DialogResult = Windows.Forms.DialogResult.OK Then
         Dim oParamRetorno As parametros
         oParamRetorno = f.ResultadoBusqueda
         MdBuscador.Campo_clave_tablas = oParamRetorno.CodBuscar
      End If
      f.Dispose()
   End Sub
   ''' <summary>
   ''' A message of exactly 0 shows nothing; anything else appears in the self-hiding WinPopup1
   ''' window titled ElriVo.
   ''' </summary>
   Public Sub Mensaje(ByVal mensaje_desplegar As String)
      If mensaje_desplegar = "0" Then
      Else
         WinPopup1.WinPopupTitulo = "ElriVo"
         WinPopup1.WinPopupMensaje = mensaje_desplegar
         WinPopup1.WinPopupAutoHide = True
         WinPopup1.WinPopupGosthSpeed = 25
         WinPopup1.WinPopupAutoShow = True
         WinPopup1.WinPopupGosth = True
      End If
   End Sub
   ''' <summary>
   ''' Same as buscar_tabla, but it also gives the search dialog a condition built from the company
   ''' code.
   ''' </summary>
   Public Sub buscar_producto(ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, Optional ByVal orden As Long = 0)
      Dim f As New BuscarProducto
      MdBuscador.Campo_clave_tablas = 0
      Principal.CodigoBus = nombre_campo_codigo
      Principal.DescripcionBus = nombre_campo_descripcion
      Principal.NumCodigoBus = nombre_campo_numcodigo
      Principal.NombretablaBus = nombre_tabla
      f.sentencia_where = "P.CODEMPRESA=" & Principal.EmpCodigo & "'-------"
      f.Text = nombre_tabla
      f.ShowDialog()
      If f.DialogResult = Windows.Forms.DialogResult.OK Then
         Dim oParamRetorno As parametros
         oParamRetorno = f.ResultadoBusqueda
         MdBuscador.Campo_clave_tablas = oParamRetorno.CodBuscar
      End If

      f.Dispose()

   End Sub

#End Region
   Private Sub btnImprimirSimple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimirSimple.Click

   End Sub
   ''' <summary>
   ''' Draws three text lines in 18-point bold Arial at the left margin, each one line height below
   ''' the previous one, and ends the document after this page.
   ''' </summary>
   Private Sub print_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)

      Dim leftMargin As Single = e.MarginBounds.Left
      Dim printFont As New Font("Arial", 18, FontStyle.Bold)
      Dim lineHeight As Single = printFont.GetHeight(e.Graphics)
      Dim yPos As Single = lineHeight
      e.Graphics.DrawString("N" & vbCr, printFont, Brushes.Black, leftMargin, lineHeight)
      yPos += printFont.GetHeight(e.Graphics)


      e.Graphics.DrawString("A50,0,0,1,1,1,N,'EJEMPLO'" & vbCr, printFont, Brushes.Black, e.MarginBounds.Left, yPos)
      yPos += printFont.GetHeight(e.Graphics)

      e.Graphics.DrawString("P1" & vbCr, printFont, Brushes.Black, e.MarginBounds.Left, yPos)


      e.HasMorePages = False
   End Sub

   ''' <summary>
   ''' Opens the printer device path with CreateFile and wraps the handle in a FileStream. For each
   ''' detail row it writes one command block per unit of Cantidad, so a row with quantity 3
   ''' produces three blocks. Each block is made of the N line, a B-prefixed line carrying the
   ''' quoted product code, A-prefixed lines carrying the quoted description and fixed text, and P1.
   ''' </summary>
   Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
      LPTPORT = "LPT1"
      LPTPORT = "\??\USB#VID_0A5F&PID_0164#D5N224201549#{a5dcbf10-6530-11d2-901f-00c04fb951ed}"
      Dim RemitoImpre As String = RichTextBox1.Text
      'Abre el puerto
      hPort = CreateFile(LPTPORT, GENERIC_WRITE, FILE_SHARE_WRITE, Nothing, OPEN_EXISTING, 0, 0)
      Dim port As IntPtr
      port = New IntPtr(hPort)
      Dim stream As FileStream
      'Create the file stream and object to use it with StreamWriter
      Try
         ' An invalid handle makes this constructor throw, so the error is shown and nothing is
         ' written. Passing False means the stream does not own the handle, which is why
         ' CloseHandle is called after the streams are closed.
         stream = New FileStream(port, FileAccess.Write, False)
      Catch myError As Exception
         MsgBox(myError.Message)
         Exit Sub
      End Try
      'Create the StreamWriter
      Dim writer As StreamWriter
      writer = New StreamWriter(stream)
      'Escribo lo deseado
      ' '////////////////////////////////////////////////////////////////////////


      If detDetalle.Rows.Count > 0 Then

         Dim h As Long
         Dim x As Long
         Dim Texto As String
         For h = 0 To detDetalle.Rows.Count - 1
            ' Cantidad is a string and is converted implicitly to the loop bound.
            For x = 1 To detDetalle.Rows(h)("CANTIDAD")
               writer.WriteLine(" ")
               writer.WriteLine("N")
               writer.Write("B250,10,0,1B,1,4,30,B,")
               writer.Write(Chr(34))
               Texto = RTrim(detDetalle.Rows(h)("CODIGO"))
               writer.Write(Texto)
               writer.Write(Chr(34))
               writer.Write(Chr(13))
               writer.Write(Chr(10))
               writer.Write("A250,70,0,2,1,1,N,")
               writer.Write(Chr(34))
               Texto = RTrim(detDetalle.Rows(h)("DESCRIPCION"))
               ' Descriptions longer than 40 characters are cut to their first 40 before being
               ' quoted.
               If Texto.Trim.Length > 40 Then
                  Texto = Texto.Substring(0, 40)
               End If
               writer.Write(Texto.Trim)
               writer.Write(Chr(34))
               writer.Write(Chr(13))
               writer.Write(Chr(10))
               writer.Write("A250,90,0,2,1,1,N,")
               writer.Write(Chr(34))

               Texto = "Tienda Ejemplo"
               If Texto.Trim.Length > 40 Then
                  Texto = Texto.Substring(0, 40)
               End If
               writer.Write(Texto.Trim)
               writer.Write(Chr(34))
               writer.Write(Chr(13))
               writer.Write(Chr(10))
               writer.Write(Chr(34))
               writer.Write(Chr(13))
               writer.Write(Chr(10))
               writer.WriteLine("P1")

            Next

         Next
      End If
      ' '////////////////////////////////////////////////////////////////////////
      writer.Flush()
      'Cerramos los streams
      writer.Close()
      'Cerramos los streams
      stream.Close()
      ' The streams are flushed and closed first, then the handle from CreateFile is released.
      retval = CloseHandle(hPort)
      retval = CloseHandle(hPort)
   End Sub

   Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
   End Sub

   Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged

   End Sub

   Private Sub TextBox9_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox9.TextChanged

   End Sub
End Class
