Imports System.Xml.Serialization

Namespace Driver
    ''' <summary>
    ''' Linear scaling of a variable: RowLow..RowHigh (raw PLC value) maps to ScaledLow..ScaledHigh
    ''' (engineering units). Values pass unchanged when it is off or the variable's type is not
    ''' scalable.
    ''' </summary>
    Public Class Scaling
        Public Property Enabled As Boolean
        Public Property RowLow As Double = 0
        Public Property RowHigh As Double = 100
        Public Property ScaledLow As Double = 0
        Public Property ScaledHigh As Double = 100

        <XmlIgnore()>
        Public Property Parent As Variabile

        Public Sub New()
        End Sub

        Public Sub New(ByVal parent As Variabile)
            Me.Parent = parent
        End Sub

        Private Function attivo(ByVal o As Object) As Boolean
            Return Enabled AndAlso Parent IsNot Nothing AndAlso Parent.IsScalable AndAlso IsNumeric(o)
        End Function

        Public Function GetScaledValue(ByVal raw As Object) As Object
            If Not attivo(raw) Then Return raw
            Return (CDbl(raw) - RowLow) * (ScaledHigh - ScaledLow) / (RowHigh - RowLow) + ScaledLow
        End Function

        Public Function GetRowValue(ByVal scaled As Object) As Object
            If Not attivo(scaled) Then Return scaled
            Return (CDbl(scaled) - ScaledLow) * (RowHigh - RowLow) / (ScaledHigh - ScaledLow) + RowLow
        End Function
    End Class
End Namespace
