Imports System.Reflection

'Lo que las pruebas necesitan para manejar las ventanas como un usuario
Public Module Ayuda
    ''' <summary>
    ''' Answers waiting for the next modal window, shared by every Responder call.
    ''' </summary>
    Private Pendientes As New Queue(Of Action(Of Form))
    ''' <summary>
    ''' Forms already answered; the list is never cleared, so each form gets at most one answer.
    ''' </summary>
    Private Vistos As New List(Of Form)

    'Contesta, en orden, cada ventana modal que se abra
    Public Sub Responder(ByVal ParamArray acciones() As Action(Of Form))
        For Each accion In acciones
            Pendientes.Enqueue(accion)
        Next
        ' A Windows Forms timer ticks through the message loop, so the handler runs while
        ' ShowDialog or MsgBox is blocking the code that opened the window; Responder has to run
        ' on that UI thread before the window opens.
        Dim Reloj As New Timer With {.Interval = 100}
        AddHandler Reloj.Tick,
            Sub()
                ' The loop walks a copy, because an answer can close forms and change OpenForms
                ' while the loop runs.
                For Each f As Form In New ArrayList(Application.OpenForms)
                    If f.Modal AndAlso f.Visible AndAlso Not Vistos.Contains(f) AndAlso Pendientes.Count > 0 Then
                        Vistos.Add(f)
                        ' At most one form is answered per tick, and the timer stops before the
                        ' last answer runs.
                        If Pendientes.Count = 1 Then Reloj.Stop()
                        Pendientes.Dequeue()(f)
                        Exit For
                    End If
                Next
            End Sub
        Reloj.Start()
    End Sub

    Public Function Contestar(ByVal resultado As DialogResult) As Action(Of Form)
        ' Setting DialogResult closes a modal form and makes its ShowDialog return resultado.
        Return Sub(f) f.DialogResult = resultado
    End Function

    'Corre la prueba en un hilo de interfaz propio
    Public Sub EnUI(ByVal accion As Action)
        Dim Falla As Exception = Nothing
        Dim Hilo As New Threading.Thread(
            Sub()
                Try
                    accion()
                Catch ex As Exception
                    Falla = ex
                End Try
            End Sub)
        ' Windows Forms dialogs and controls expect a single-threaded apartment.
        Hilo.SetApartmentState(Threading.ApartmentState.STA)
        Hilo.Start()
        ' A modal window nobody answers would block forever, so after two minutes the test fails
        ' with TimeoutException.
        If Not Hilo.Join(120000) Then Throw New TimeoutException("la prueba no termino")
        ' Rethrows a failed assertion on the calling thread, keeping its original stack trace.
        If Falla IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Falla).Throw()
    End Sub

    'Dispara un evento como lo haria Windows Forms (OnKeyPress, OnValidated, OnClick...)
    Public Sub Disparar(ByVal control As Control, ByVal metodo As String, ByVal e As EventArgs)
        ' The search includes inherited protected methods and needs a parameter of e's exact
        ' runtime type; with no such method GetMethod returns Nothing and Invoke throws
        ' NullReferenceException.
        control.GetType().GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {e.GetType()}, Nothing).Invoke(control, New Object() {e})
        ' DoEvents runs the messages the call queued before the test checks results.
        Application.DoEvents()
    End Sub

    Public Sub Tecla(ByVal control As Control, ByVal tecla As Char)
        Disparar(control, "OnKeyPress", New KeyPressEventArgs(tecla))
    End Sub

    Public Function Campo(ByVal objeto As Object, ByVal nombre As String) As Object
        Return objeto.GetType().GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objeto)
    End Function

    Public Sub Sql(ByVal ParamArray sentencias() As String)
        Dim ser As New BD.ABD
        Dim cnn As SqlClient.SqlConnection = ser.Abrir()
        For Each s In sentencias
            ' Statements run in order on one connection; a failing one throws and the rest are
            ' skipped.
            Call New SqlClient.SqlCommand(s, cnn).ExecuteNonQuery()
        Next
        ser.Cerrar(cnn)
    End Sub

    'La pantalla de etiquetas abierta, con la empresa de ElriVo.xml y sus productos de prueba
    Public Function Pantalla() As ImpresionNueva
        Principal.Configuraciones()
        Principal.CargarConfiguraciones()
        ' Deleting first gives every test the same two products, 7790001 and 7790002, with the
        ' size, color, IVA, currency and price rows that later assertions expect.
        Sql("DELETE FROM PRODUCTOS WHERE CODEMPRESA = 1", "DELETE FROM TALLE WHERE CODEMPRESA = 1", "DELETE FROM COLOR WHERE CODEMPRESA = 1",
            "DELETE FROM IVA WHERE CODEMPRESA = 1", "DELETE FROM PRECIO WHERE CODEMPRESA = 1", "DELETE FROM MONEDA WHERE CODMONEDA = 11",
            "INSERT INTO PRODUCTOS VALUES (101, 1, '7790001', 'REMERA LISA', 'M', 1, 'AZ', 1)",
            "INSERT INTO PRODUCTOS VALUES (102, 1, '7790002', 'MEDIA', 'U', 1, 'NE', 1)",
            "INSERT INTO TALLE VALUES ('M', 1, 'MEDIANO')", "INSERT INTO TALLE VALUES ('U', 1, 'UNICO')",
            "INSERT INTO COLOR VALUES ('AZ', 1, 'AZUL')", "INSERT INTO COLOR VALUES ('NE', 1, 'NEGRO')",
            "INSERT INTO IVA VALUES (1, 1, 1.1)", "INSERT INTO MONEDA VALUES (11, 1, 'GS', 'GUARANIES', 'Gs', 0)",
            "INSERT INTO PRECIO VALUES (101, 1, 11, 1, 1455)", "INSERT INTO PRECIO VALUES (102, 1, 11, 1, 200)")
        Dim f As New ImpresionNueva
        ' Show is not modal, so the test keeps running with the screen open.
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    'Codigo en TextBox9, cantidad en TxtMoneda3 y Enter, como lo hace el usuario
    Public Sub Agregar(ByVal f As ImpresionNueva, ByVal codigo As String, ByVal cantidad As String)
        f.TextBox9.Text = codigo
        ' Validated fires before the quantity is set, so the product is looked up first, as when
        ' the user leaves the code box.
        Disparar(f.TextBox9, "OnValidated", EventArgs.Empty)
        f.TxtMoneda3.Text = cantidad
        Tecla(f.TxtMoneda3, ChrW(13))
    End Sub

    Public Function Detalle(ByVal f As ImpresionNueva) As DataTable
        Return Campo(f, "detDetalle")
    End Function
End Module
