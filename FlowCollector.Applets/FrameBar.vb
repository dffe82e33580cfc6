Namespace Global.QuataRo.Shared.Components.UI
    ''' <summary>
    ''' A section heading: its text followed by an etched line across the rest of the width.
    ''' </summary>
    Public Class FrameBar
        Inherits Control

        ''' <summary>
        ''' Double buffering with all painting done in WM_PAINT stops flicker, and ResizeRedraw
        ''' repaints the whole control on every resize so the line always spans the current width.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            ' The text is only drawn in OnPaint, so a new text needs a repaint before it shows.
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using bold As New Font(Font, FontStyle.Bold)
                Dim textSize As Size = TextRenderer.MeasureText(e.Graphics, Text, bold)
                ' The text is centred vertically with integer division: a height of 20 and a text
                ' height of 13 put its top at 3.
                TextRenderer.DrawText(e.Graphics, Text, bold, New Point(0, (Height - textSize.Height) \ 2), ForeColor)
                ' The line starts 4 pixels after the text, or at the left edge when there is no
                ' text. A text 60 pixels wide gives x = 64.
                Dim x As Integer = If(String.IsNullOrEmpty(Text), 0, textSize.Width + 4)
                Dim y As Integer = Height \ 2
                ' When the text fills the width, x reaches Width and no line is drawn at all.
                If x < Width Then ControlPaint.DrawBorder3D(e.Graphics, x, y, Width - x, 2, Border3DStyle.Etched, Border3DSide.Top)
            End Using
        End Sub
    End Class
End Namespace
