' Stand-in for the outside control LaMarvin.Windows.Forms.ColorPicker: a colour swatch;
' a click opens a ColorDialog, and a new colour raises ColorChanged.
Namespace LaMarvin.Windows.Forms
    Public Class ColorPicker
        Inherits Control

        Private mColor As Color = SystemColors.Control
        Private mTextDisplayed As Boolean = True

        Public Event ColorChanged As EventHandler

        Public Property Color() As Color
            Get
                Return mColor
            End Get
            Set(ByVal value As Color)
                If value <> mColor Then
                    mColor = value
                    Invalidate()
                    RaiseEvent ColorChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Property TextDisplayed() As Boolean
            Get
                Return mTextDisplayed
            End Get
            Set(ByVal value As Boolean)
                mTextDisplayed = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using dialogo As New ColorDialog
                dialogo.Color = mColor
                If dialogo.ShowDialog(Me) = DialogResult.OK Then Color = dialogo.Color
            End Using
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Using brocha As New SolidBrush(mColor)
                e.Graphics.FillRectangle(brocha, ClientRectangle)
            End Using
            If mTextDisplayed Then TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor)
        End Sub
    End Class
End Namespace
