' Stand-in for a third-party progress bar that no registry serves: a small working replacement. It
' paints its background, a bar filled in proportion to Position within PositionMin..PositionMax,
' shaded from ColorBarBorder at its edges to ColorBarCenter in its middle and cut into segments
' SteepDistance pixels apart (0: solid), and its Text centred, with a shadow of TextShadowAlpha
' (0: none).
Imports System.Drawing.Drawing2D

Namespace Framework.Controls
    Public Class XpProgressBar
        Inherits Control

        Private positionValue As Integer

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        End Sub

        Public Property ColorBackGround As Color = Color.White
        Public Property ColorBarBorder As Color = Color.LightSkyBlue
        Public Property ColorBarCenter As Color = Color.SteelBlue
        Public Property ColorText As Color = Color.Black
        Public Property PositionMin As Integer = 0
        Public Property PositionMax As Integer = 100
        Public Property SteepDistance As Byte = 2
        Public Property TextShadowAlpha As Byte = 0

        Public Property Position As Integer
            Get
                Return positionValue
            End Get
            Set(value As Integer)
                positionValue = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            g.Clear(ColorBackGround)
            Dim inner As New Rectangle(1, 1, Width - 2, Height - 2)
            Dim span = Math.Max(1, PositionMax - PositionMin)
            Dim filled = CInt(inner.Width * Math.Min(1.0, Math.Max(0.0, (Position - PositionMin) / span)))
            If filled > 0 Then
                Dim bar As New Rectangle(inner.X, inner.Y, filled, inner.Height)
                Using shade As New LinearGradientBrush(inner, ColorBarBorder, ColorBarCenter, LinearGradientMode.Vertical)
                    shade.Blend = New Blend With {.Factors = {0.0F, 1.0F, 0.0F}, .Positions = {0.0F, 0.5F, 1.0F}}
                    g.FillRectangle(shade, bar)
                End Using
                If SteepDistance > 0 Then
                    Using gap As New Pen(ColorBackGround)
                        For x = bar.X + SteepDistance To bar.Right - 1 Step SteepDistance
                            g.DrawLine(gap, x, bar.Y, x, bar.Bottom)
                        Next
                    End Using
                End If
            End If
            g.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
            Dim centred = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
            If TextShadowAlpha > 0 Then
                TextRenderer.DrawText(g, Text, Font, New Rectangle(2, 2, Width, Height), Color.FromArgb(TextShadowAlpha, Color.Black), centred)
            End If
            TextRenderer.DrawText(g, Text, Font, ClientRectangle, ColorText, centred)
        End Sub
    End Class
End Namespace
