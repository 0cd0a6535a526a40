Imports System.Runtime.CompilerServices

Namespace Controlli.Drawing

    Public Module Colors

        ''' <summary>The colour with each channel lowered by percent (15 = 15% darker).</summary>
        <Extension>
        Public Function DarkColor(c As Color, percent As Integer) As Color
            Return Color.FromArgb(c.A, c.R * (100 - percent) \ 100, c.G * (100 - percent) \ 100, c.B * (100 - percent) \ 100)
        End Function

    End Module

End Namespace
