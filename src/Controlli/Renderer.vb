Imports System.Drawing.Drawing2D

Namespace Controlli.Renderer

    Public Class ToolstripColors
        Public Property BackgroundTop As Color = Color.FromArgb(227, 239, 255)
        Public Property BackgroundBottom As Color = Color.FromArgb(190, 215, 247)
    End Class

    ''' <summary>Paints the tool strips in light blue.</summary>
    Public Class Office2007Renderer
        Inherits ToolStripProfessionalRenderer

        Public ReadOnly Property Toolstrip As New ToolstripColors
        ''' <summary>True paints the strips with a gradient, False plain in BackgroundTop.</summary>
        Public Property AlterColor As Boolean = True
        ''' <summary>Text colour that goes with these strips.</summary>
        Public Property OverrideColor As Color = Color.FromArgb(21, 66, 139)

        Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
            If TypeOf e.ToolStrip Is ToolStripDropDown OrElse e.AffectedBounds.Width <= 0 OrElse e.AffectedBounds.Height <= 0 Then
                MyBase.OnRenderToolStripBackground(e)
            ElseIf AlterColor Then
                Using b As New LinearGradientBrush(e.AffectedBounds, Toolstrip.BackgroundTop, Toolstrip.BackgroundBottom, LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(b, e.AffectedBounds)
                End Using
            Else
                Using b As New SolidBrush(Toolstrip.BackgroundTop)
                    e.Graphics.FillRectangle(b, e.AffectedBounds)
                End Using
            End If
        End Sub
    End Class

    Public Class Utils
        Public Enum RendererType
            Office2007
        End Enum

        ''' <summary>Makes the renderer of this type the one of every strip that uses the manager's.</summary>
        Public Shared Sub SetManagerRenderer(tipo As RendererType)
            ToolStripManager.Renderer = New Office2007Renderer()
        End Sub
    End Class

End Namespace
