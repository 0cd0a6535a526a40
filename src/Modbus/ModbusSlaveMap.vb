Imports Landador.Mapping

Namespace Modbus
    ''' <summary>
    ''' Lato Modbus di una mappatura: Write scrive il valore S7 nei registri (o bit) della
    ''' variabile; una scrittura del master arriva all'altro lato con WriteToMapped.
    ''' </summary>
    Public Class ModbusSlaveMap
        Inherits Map

        Private ReadOnly mVariable As Variable

        Public Sub New(v As Variable)
            mVariable = v
            v.Map = Me
        End Sub

        ''' <summary>
        ''' Slave, area di memoria, variabile.
        ''' </summary>
        Public Overrides ReadOnly Property Parameters As List(Of String)
            Get
                Dim l As New List(Of String)
                If mVariable.Parent IsNot Nothing AndAlso mVariable.Parent.Parent IsNot Nothing Then
                    l.Add(mVariable.Parent.Parent.Name)
                    l.Add(mVariable.Parent.Name)
                    l.Add(mVariable.Name)
                End If
                Return l
            End Get
        End Property

        ''' <summary>
        ''' Nothing (variabile S7 non ancora letta) non cambia i registri; una variabile tolta
        ''' dall'area non scrive più.
        ''' </summary>
        Public Overrides Sub Write(o As Object)
            If o Is Nothing OrElse mVariable.Parent Is Nothing Then Return
            mVariable.Parent.WriteValue(mVariable, o)
        End Sub

        Public Overrides ReadOnly Property IsWritable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function GetValue() As Object
            If mVariable.Parent Is Nothing Then Return Nothing
            Return mVariable.Parent.ReadValue(mVariable)
        End Function

        Public Overrides Function GetQuality() As Quality
            Return If(mVariable.Parent Is Nothing, Quality.Disconnected, Quality.Good)
        End Function

        ''' <summary>
        ''' Passa all'altro lato il valore scritto dal master. Un array prende il tipo di elemento
        ''' del valore attuale dell'altro lato (ad es. Byte() per un ARRAY OF BYTE).
        ''' </summary>
        Friend Sub WriteToMapped(value As Object)
            If MappedVar Is Nothing OrElse Not MappedVar.IsWritable OrElse mVariable.Parent Is Nothing Then Return
            Dim current As Object = MappedVar.GetValue()
            If TypeOf value Is Array AndAlso TypeOf current Is Array AndAlso current.GetType IsNot value.GetType Then
                Dim src As Array = CType(value, Array)
                Dim dst As Array = Array.CreateInstance(current.GetType.GetElementType, src.Length)
                For i As Integer = 0 To src.Length - 1
                    dst.SetValue(Convert.ChangeType(src.GetValue(i), dst.GetType.GetElementType), i)
                Next
                value = dst
            End If
            MappedVar.Write(value)
        End Sub
    End Class
End Namespace
