Imports System.Drawing.Drawing2D
Namespace cc
''' <summary>
''' The licence screens' pictures, embedded in the assembly as cc.&lt;name&gt;.png, and their drawing.
''' </summary>
Public Class Resources
    Public Shared Function GetImage(ByVal name As String) As Image
        Return Image.FromStream(GetType(Resources).Assembly.GetManifestResourceStream("cc." & name & ".png"))
    End Function
End Class

Public Module ScreenDrawing
    ''' <summary>
    ''' The background of the licence screens: white fading to light blue.
    ''' </summary>
    Public Function frmBackground(ByVal width As Integer, ByVal height As Integer) As Image
        Dim picture As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(picture), fill As New LinearGradientBrush(New Rectangle(0, 0, width, height), Color.White, Color.LightSteelBlue, LinearGradientMode.Vertical)
            g.FillRectangle(fill, 0, 0, width, height)
        End Using
        Return picture
    End Function

    ''' <summary>
    ''' Paints a button of the licence screens in the XP manner: a rounded, shaded face with its text.
    ''' </summary>
    Public Sub DrawXPButton(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim button As Button = CType(sender, Button)
        Dim face As New Rectangle(0, 0, button.Width - 1, button.Height - 1)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.Clear(button.Parent.BackColor)
        Using outline As New GraphicsPath()
            outline.AddArc(face.Left, face.Top, 6, 6, 180, 90)
            outline.AddArc(face.Right - 6, face.Top, 6, 6, 270, 90)
            outline.AddArc(face.Right - 6, face.Bottom - 6, 6, 6, 0, 90)
            outline.AddArc(face.Left, face.Bottom - 6, 6, 6, 90, 90)
            outline.CloseFigure()
            Using fill As New LinearGradientBrush(face, Color.White, If(button.Enabled, Color.Gainsboro, Color.WhiteSmoke), LinearGradientMode.Vertical), edge As New Pen(If(button.Enabled, Color.FromArgb(0, 60, 116), Color.DarkGray))
                g.FillPath(fill, outline)
                g.DrawPath(edge, outline)
            End Using
        End Using
        TextRenderer.DrawText(g, button.Text, button.Font, face, If(button.Enabled, button.ForeColor, SystemColors.GrayText), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub
End Module
End Namespace
