Namespace TxtMoneda
    'Caja de numeros: TextoSQL muestra un valor con TxtMonedaDecimales decimales
    Public Class TxtMoneda
        Inherits System.Windows.Forms.TextBox

        Public Property TxtMonedaBase As String
        Public Property TxtMonedaDecimales As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Container As System.ComponentModel.IContainer)
            MyClass.New()
            Container.Add(Me)
        End Sub

        'Solo numeros
        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Digits, control keys such as Backspace and Enter, and the characters . , - pass, so
            ' Enter still reaches the handlers watching this box.
            If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or ".,-".Contains(e.KeyChar)) Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub

        Public Sub TextoSQL(ByVal valor As Object)
            Dim Decimales As Integer = Val(TxtMonedaDecimales)
            ' Val gives 0 for empty or non-numeric text; 1600.5 with 2 decimals shows 1600.50, and
            ' with 0 decimals Math.Round rounds to even and shows 1600.
            Me.Text = Math.Round(CDec(valor), Decimales).ToString("F" & Decimales)
        End Sub
    End Class
End Namespace
