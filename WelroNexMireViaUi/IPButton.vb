Imports System.Drawing.Drawing2D

Partial Public Class IPButton
    Inherits Button

#Region "Constructor"
    '**************************************************************************************************************************************************
    ' Standard CTOR. Load & Initialize Design-Time components,other
    '**************************************************************************************************************************************************
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region


    Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
        MyBase.OnPaint(pevent)

        ' Draw vertical gading
        Dim g As Graphics = pevent.Graphics
        ' A zero width or height makes the gradient brush constructor throw, so painting needs a
        ' non-empty size.
        Dim r As New Rectangle(New Point(0, 0), Size)
        ' Top edge is grey 126 and bottom is grey 43, so at the default 128x49 size the shade
        ' darkens over 49 pixels.
        Using b As Brush = New LinearGradientBrush(r, Color.FromArgb(126, 126, 126), Color.FromArgb(43, 43, 43), LinearGradientMode.Vertical)
            g.FillRectangle(b, r)
        End Using
        ' The gradient covers what the base painted, so the image, caption and focus cue go on top.
        If Image IsNot Nothing Then g.DrawImage(Image, (Width - Image.Width) \ 2, (Height - Image.Height) \ 2)
        TextRenderer.DrawText(g, Text, Font, r, ForeColor)
        If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(r, -3, -3))

    End Sub

End Class
