' In Landador.Extensions, which every window using these members imports.
Namespace Extensions

    Public Module NumericUpDownExtensions

        ''' <summary>Sets the range and adds it to the control's tooltip.</summary>
        <System.Runtime.CompilerServices.Extension>
        Public Sub AddMinMaxToToolTip(nud As NumericUpDown, tt As ToolTip, min As Decimal, max As Decimal)
            nud.Minimum = min
            nud.Maximum = max
            Dim testo As String = tt.GetToolTip(nud)
            tt.SetToolTip(nud, If(testo = "", "", testo & vbCrLf) & String.Format("Min: {0} - Max: {1}", min, max))
        End Sub

        <System.Runtime.CompilerServices.Extension>
        Public Function IntegerValue(nud As NumericUpDown) As Integer
            Return CInt(nud.Value)
        End Function

    End Module

End Namespace
