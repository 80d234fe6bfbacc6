Imports SentConfiguracion

Module Principal
    ''' <summary>
    ''' Shared data-access object that CargarConfiguraciones queries for the configuration rows of
    ''' the current company.
    ''' </summary>
    Private configuracionDatos As New SentConfiguracion.Configuracion
    ''' <summary>
    ''' Module-level reader reused by CargarConfiguraciones; its Finally block closes it after each
    ''' load, so it never stays open between calls.
    ''' </summary>
    Private dr As SqlClient.SqlDataReader
#Region "Parámetros Cargados"
    'Parámetros Cargados por el usuario al iniciar el mismo
    'Para el usuario del sistema
    Public UsuCodigo As Long
    Public UsuDescripcion As String
    Public UsuNivel As Integer
    Public UsuPassword As String
    ''' <summary>
    ''' Set by Configuraciones from the XML key EmpCodigo, and used afterwards by
    ''' CargarConfiguraciones to pick which company's configuration row is read.
    ''' </summary>
    Public EmpCodigo As Long
    Public EmpDescripcion As String
    Public SucCodigo As Long
    Public SucDescripcion As String
    ''' <summary>
    ''' main sets this to 0 before the login dialog; if it is still 0 once the stock window closes,
    ''' the process is ended at once.
    ''' </summary>
    Public Entrar As Long

    'Para la Busqueda de codigo correlativo
    Public CodBuscar As Long
    'para la busqueda de codigo de cuenta
    Public CodBuscarCuenta As Long
    Public NumBuscarCuenta As Long


#End Region

    Public nomImpresora As String
    Public IpMaquina As String
    Public IpMaquinaImp As String
    Public IpMaquinaSuc As String
    Public CodigoBus As String
    Public NumCodigoBus As String
    Public DescripcionBus As String
    Public NombretablaBus As String 'para saber de cual tabla buscamos
    Public DesModulo As String
    Public NumSistemas As String
    Public ModuloCodigo As String
    ''' <summary>
    ''' main gives this a default of 125; Configuraciones replaces it when the XML file has a
    ''' PorcenVista key.
    ''' </summary>
    Public PorcenVista As Integer
	'Variables comunes
	Public NumCaja As Long
	Public NumeroCaja As String
	Public CodSucursalCaja As Long
	Public PorcenEnc As Decimal = 0
    Public CodCobrador As Long
    Public NumCobrador As String
    Public DesCobrador As String
    ''' <summary>
    ''' The account code, number and description fields for exchange differences are filled from the
    ''' configuration row, where the number and description columns are named NUMDIF... and
    ''' DESDIF... rather than NUMCUEDIF... and DESCUEDIF....
    ''' </summary>
    Public CUEDIFCAMPAGO As String
    Public NUMCUEDIFCAMPAGO As String
    Public DESCUEDIFCAMPAGO As String
    Public CUEDIFCAMCOBRO As String
    Public NUMCUEDIFCAMCOBRO As String
    Public DESCUEDIFCAMCOBRO As String
	'Variables de Configuraciones
	Public CANDECIMALESIMPORTE As String
	Public CANDECIMALESCANTIDAD As String
	Public MONEDA1 As String
	Public MONEDA2 As String
	Public PRODUCTO1 As String
	Public PRODUCTO2 As String
	Public PRODUCTO3 As String
    ''' <summary>
    ''' A character set holding punctuation, Spanish lowercase and uppercase letters with ñ and
    ''' accented vowels, digits, and then backspace (Chr(8)), carriage return (Chr(13)) and a space.
    ''' </summary>
    Public StringCadena As String = ",.-; :_´ç¨Ç`+^*¡ºª!·$%&/()=?¿¡\|@#~€¬[]{}<>abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ@0123456789*" & Chr(8) & Chr(13) & " "
    Public CALCIVA As String
    Public CALCDESC As String
    Public PORCENDESC As String
    Public COSTOPP As String
    Public COSTOUC As String
    Public CONCOLOR1 As String
    Public CONCOLOR2 As String
    Public CONCOLOR3 As String
    Public CONCOLOR4 As String
    Public CONCOLOR5 As String
    Public CONCOLOR6 As String
    Public CONCOLOR7 As String
    Public CONCOLOR8 As String
    Public CONCOLOR9 As String
    Public CONCOLOR10 As String
    Public TAMANO1 As String
    Public TAMANO2 As String
    Public TAMANO3 As String
    Public TAMANO4 As String
    Public TAMANO5 As String
    Public TAMANO6 As String
    Public FORMATOFECHA As String
    Public FECGRA As String
    Public CONCOMPRAS As String
    Public CONVENTAS As String
    Public CONCAJA As String
    Public CONCOBROS As String
    Public CONPAGOS As String
    Public CONBANCOS As String
    Public CONDEVO As String
    Public CONTRANSFER As String
    Public CONAJUSTE As String
    Public CONTARJE As String
    Public CONNDEBITO As String
    Public CONNCREDITO As String
    Public CONRETENPRO As String
    Public CONRETENCLI As String

    ''' <summary>
    ''' WinForms dialogs need a single-threaded apartment, which is why STAThread is set; startup
    ''' runs login, then the XML settings, then the database settings, and then opens the main
    ''' window as a modal dialog.
    ''' </summary>
    <STAThread()> Sub main()
        Dim frmAcceso As New Acceso
        Dim frmStock As New MDIStock

        PorcenVista = 125


        NumSistemas = 2
        Entrar = 0
        ' ShowDialog blocks until the login form closes; the loading steps below run whatever the
        ' dialog's result is.
        frmAcceso.ShowDialog()
        ' Configuraciones must run first because it sets EmpCodigo, which CargarConfiguraciones
        ' uses as its query key; XML values here also overwrite any user or company values set
        ' during login.
        Call Configuraciones()
        Call CargarConfiguraciones()
        frmStock.IsMdiContainer = True
        frmStock.Text = "STOCK " & EmpDescripcion
        ' The modal stock window keeps main waiting until it is closed, so the Entrar check runs
        ' only at shutdown.
        frmStock.ShowDialog()
        If Entrar = 0 Then End
    End Sub

    ''' <summary>
    ''' Reads every row returned for EmpCodigo into the module globals, so with several rows the
    ''' last one wins and with no rows the globals keep their previous values. Each assignment
    ''' relies on implicit conversion; a failing column (for example a DBNull) raises an error that
    ''' the inner handler shows, which leaves every field after it unchanged, giving a partial load.
    ''' </summary>
    Public Sub CargarConfiguraciones()
        Try


            ' A failure inside this call is caught by the outer handler; if it returns Nothing,
            ' both Read and the Close in Finally throw, and the outer handler shows the message.
            dr = configuracionDatos.BuscarConfiguracion(EmpCodigo)

            Try
                Do While dr.Read
                    MONEDA1 = dr("MONEDA1")
                    MONEDA2 = dr("MONEDA2")
                    CANDECIMALESIMPORTE = dr("CANDECIMALESIMPORTE")
                    CANDECIMALESCANTIDAD = dr("CANDECIMALESCANTIDAD")
                    PRODUCTO1 = dr("PRODUCTO1")
                    FORMATOFECHA = dr("FORMATOFECHA")
                    PRODUCTO2 = dr("PRODUCTO2")
                    PRODUCTO3 = dr("PRODUCTO3")
                    CALCIVA = dr("CALCIVA")
                    CALCDESC = dr("CALCDESC")
                    COSTOPP = dr("COSTOPP")
                    CONCOLOR1 = dr("COLOR1")
                    CONCOLOR2 = dr("COLOR2")
                    CONCOLOR3 = dr("COLOR3")
                    CONCOLOR4 = dr("COLOR4")
                    CONCOLOR5 = dr("COLOR5")
                    CONCOLOR6 = dr("COLOR6")
                    CONCOLOR7 = dr("COLOR7")
                    CONCOLOR8 = dr("COLOR8")
                    CONCOLOR9 = dr("COLOR9")
                    CONCOLOR10 = dr("COLOR10")
                    TAMANO1 = dr("TAMANO1")
                    TAMANO2 = dr("TAMANO2")
                    TAMANO3 = dr("TAMANO3")
                    TAMANO4 = dr("TAMANO4")
                    TAMANO5 = dr("TAMANO5")
                    TAMANO6 = dr("TAMANO6")
                    CONCOMPRAS = dr("CONCOMPRAS")
                    CONVENTAS = dr("CONVENTAS")
                    CONCAJA = dr("CONCAJA")
                    CONCOBROS = dr("CONCOBROS")
                    CONPAGOS = dr("CONPAGOS")
                    CONBANCOS = dr("CONBANCOS")
                    CONDEVO = dr("CONDEVO")
                    CONTRANSFER = dr("CONTRANSFER")
                    CONAJUSTE = dr("CONAJUSTE")
                    CONTARJE = dr("CONTARJE")
                    CONNDEBITO = dr("CONNDEBITO")
                    CONNCREDITO = dr("CONNCREDITO")
                    CONRETENPRO = dr("CONRETENPRO")
                    CONRETENCLI = dr("CONRETENCLI")

                    'CUENTAS POR DEFECTO PARA DIFERENCIAS DE CAMBIO
                    CUEDIFCAMPAGO = dr("CUEDIFCAMPAGO")
                    CUEDIFCAMCOBRO = dr("CUEDIFCAMCOBRO")
                    ' The column name differs from the field name: NUMDIFCAMPAGO feeds
                    ' NUMCUEDIFCAMPAGO, and the same pattern holds for the next three lines.
                    NUMCUEDIFCAMPAGO = dr("NUMDIFCAMPAGO")
                    NUMCUEDIFCAMCOBRO = dr("NUMDIFCAMCOBRO")
                    DESCUEDIFCAMPAGO = dr("DESDIFCAMPAGO")
                    DESCUEDIFCAMCOBRO = dr("DESDIFCAMCOBRO")
                Loop
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                dr.Close()
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads ElriVo.XML from the folder of the running assembly and copies each &lt;add key=...
    ''' value=...&gt; child of configuration/Usuario into the matching global. Keys it does not know
    ''' are ignored, a missing key leaves its global unchanged, and a repeated key lets the last
    ''' value win. There is no error handling, so a missing file or malformed XML propagates to
    ''' main.
    ''' </summary>
    Public Sub Configuraciones()
        Dim Ensamblado As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim Archivo As System.IO.FileInfo
        Dim Nodo As Xml.XmlNode
        Dim Ruta As String = Ensamblado.Location
        Dim Carpeta As String = Ruta
        Carpeta = System.IO.Path.GetDirectoryName(Ruta)
        Archivo = New System.IO.FileInfo(Carpeta & "\ElriVo.XML")
        Dim UsuarioXMLDoc As New Xml.XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities that the file refers to.
        UsuarioXMLDoc.XmlResolver = Nothing
        UsuarioXMLDoc.Load(Archivo.FullName)
        ' Each indexer returns the first child element of that name; if Usuario is absent, Nodos
        ' is Nothing and the For Each below throws.
        Dim Nodos As Xml.XmlNode = CType(UsuarioXMLDoc("configuration")("Usuario"), Xml.XmlNode)

        For Each Nodo In Nodos
            ' Only elements named add are examined, so comments and other nodes inside Usuario are
            ' skipped; an add element without a key attribute makes GetNamedItem return Nothing
            ' and the .Value access throws.
            If Nodo.Name = "add" Then
                If Nodo.Attributes.GetNamedItem("key").Value = "UsuCodigo" Then
                    ' The string value is converted implicitly to Long, so a non-numeric value
                    ' such as "abc" raises an InvalidCastException.
                    UsuCodigo = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "UsuDescripcion" Then
                    UsuDescripcion = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "UsuNivel" Then
                    UsuNivel = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "EmpCodigo" Then
                    EmpCodigo = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "EmpDescripcion" Then
                    EmpDescripcion = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "SucCodigo" Then
                    SucCodigo = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "SucDescripcion" Then
                    SucDescripcion = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "IpMaquina" Then
                    IpMaquina = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "IpMaquinaImp" Then
                    IpMaquinaImp = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "IpMaquinaSuc" Then
                    IpMaquinaSuc = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "PuertoBoleta" Then
                    puertoBoleta = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "PuertoTicket" Then
                    puertoTicket = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "NroTimbrado" Then
                    NroTimbrado = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "FechaValidez" Then
                    FechaValidez = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "PorcenVista" Then
                    ' This overrides the default of 125 that main set before calling this method.
                    PorcenVista = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "PassWord1" Then
                    PassWord1 = Nodo.Attributes.GetNamedItem("value").Value
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = "PassWord2" Then
                    PassWord2 = Nodo.Attributes.GetNamedItem("value").Value
                End If

            End If
        Next

    End Sub
    ''' <summary>
    ''' Builds a fresh Imagen form for each call, fills it from the arguments, shows it modally, and
    ''' then writes the possibly edited image and path back through the ByRef parameters before
    ''' disposing of the form.
    ''' </summary>
    Public Sub MostrarImagen(ByVal color1 As System.Drawing.Color, ByVal color2 As System.Drawing.Color, ByVal titulo1 As String, _
   ByVal titulo2 As String, ByVal texto1 As String, ByVal texto2 As String, _
   ByRef imagen As System.Drawing.Image, ByRef direccionImagen As String)

        verImagen = New Imagen

        verImagen.TopLeftColor.Color = color1
        verImagen.BottomRightColor.Color = color2
        verImagen.Label1.Text = titulo1
        verImagen.Label2.Text = titulo2
        verImagen.TextBox1.Text = texto1
        verImagen.TextBox2.Text = texto2
        verImagen.PictureBox1.Image = imagen
        verImagen.direccionImagen = direccionImagen
        Try
            ' An exception during the dialog is shown with its full ToString, including the stack
            ' trace, and the read-back below still runs.
            verImagen.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
        ' The values are read back before Dispose so they are taken while the form's controls are
        ' still live.
        imagen = verImagen.PictureBox1.Image
        direccionImagen = verImagen.direccionImagen
        verImagen.Dispose()

    End Sub

    'Parámetros Cargados por el programador


    Public UsuCodigoAcceso As Long
    Public UsuDescripcionAcceso As String
    Public UsuNivelAcceso As Integer
    Public UsuPasswordAcceso As String
    Public CodEncargado As String

#Region "Para el manejo de imagenes en los sistemas"
    ''' <summary>
    ''' Holds only the form created by the latest MostrarImagen call; each call replaces it.
    ''' </summary>
    Private verImagen As Imagen
#End Region
    Public dessistema As String
    ''' <summary>
    ''' Filled by Configuraciones from the XML keys PuertoBoleta, PuertoTicket, NroTimbrado,
    ''' FechaValidez, PassWord1 and PassWord2, kept as raw strings without validation.
    ''' </summary>
    Public puertoBoleta As String
    Public puertoTicket As String
    Public NroTimbrado As String
    Public FechaValidez As String
    Public PassWord1 As String
    Public PassWord2 As String
    ''' <summary>
    ''' Declared without As, so its type is Object.
    ''' </summary>
    Public reporte

End Module
