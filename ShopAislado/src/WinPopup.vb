Namespace WinPopup
    'Aviso con titulo y mensaje; se muestra solo, se oculta pasado un rato y puede desvanecerse
    Public Class WinPopup
        Inherits System.Windows.Forms.UserControl

        Private WithEvents Reloj As New Timer
        Private mAutoShow As Boolean
        ''' <summary>
        ''' Alpha for the text brush, from 255 (opaque) down to 0; each show resets it.
        ''' </summary>
        Private Opacidad As Integer = 255

        Public Property WinPopupTitulo As String = ""
        Public Property WinPopupMensaje As String = ""
        Public Property WinPopupAutoHide As Boolean
        Public Property WinPopupGosth As Boolean
        Public Property WinPopupGosthSpeed As Integer = 25

        Public Property WinPopupAutoShow As Boolean
            Get
                Return mAutoShow
            End Get
            Set(ByVal value As Boolean)
                mAutoShow = value
                ' Setting True shows the popup at once; setting False only stores the flag.
                If value Then Mostrar()
            End Set
        End Property

        Private Sub Mostrar()
            Opacidad = 255
            Visible = True
            BringToFront()
            Invalidate()
            ' Stopping first makes a repeated show restart the 3-second wait instead of continuing
            ' an earlier countdown or fade.
            Reloj.Stop()
            If WinPopupAutoHide Then
                Reloj.Interval = 3000
                Reloj.Start()
            End If
        End Sub

        Private Sub Reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Reloj.Tick
            ' The first tick comes 3000 ms after showing. With fading on, each tick lowers alpha
            ' by 15, so 255 reaches 0 on the 17th tick, and that tick hides the popup. Ticks are
            ' WinPopupGosthSpeed ms apart (at least 1), so 25 ms gives about 3400 ms in all.
            If WinPopupGosth AndAlso Opacidad > 0 Then
                Reloj.Interval = Math.Max(1, WinPopupGosthSpeed)
                Opacidad = Math.Max(0, Opacidad - 15)
                Invalidate()
                If Opacidad > 0 Then Exit Sub
            End If
            Reloj.Stop()
            Visible = False
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using Brocha As New SolidBrush(Color.FromArgb(Opacidad, ForeColor)), Negrita As New Font(Font, FontStyle.Bold)
                e.Graphics.DrawString(WinPopupTitulo, Negrita, Brocha, 6, 6)
                ' The message wraps inside a rectangle below the title, with a 6-pixel margin.
                e.Graphics.DrawString(WinPopupMensaje, Font, Brocha, New RectangleF(6, 28, Width - 12, Height - 34))
            End Using
        End Sub
    End Class
End Namespace
