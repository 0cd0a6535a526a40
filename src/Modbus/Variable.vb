Imports System.Xml.Serialization

Namespace Modbus
    ''' <summary>
    ''' Formato del valore nei registri (o nei bit) Modbus. I valori a 32 bit occupano due
    ''' registri, parola alta per prima.
    ''' </summary>
    Public Enum ModbusSlaveDataType
        Bit
        WordInteger
        WordUnsignedInteger
        DWordInteger
        DWordUnsignedInteger
        DWordFloatingPoint
        ArrayWordInteger
        ArrayWordUnsignedInteger
        ArrayDWordInteger
        ArrayDWordUnsignedInteger
        ArrayDWordFloatingPoint
    End Enum

    ''' <summary>
    ''' Variabile Modbus di un'area di memoria: AddressBase1 è l'indirizzo Modbus (base 1) del
    ''' primo registro o bit; Bit (0..15) è il bit nel registro per i BOOL in un'area registri,
    ''' -1 altrimenti.
    ''' </summary>
    Public Class Variable
        Public Property Name As String
        Public Property AddressBase1 As UShort
        Public Property DataType As ModbusSlaveDataType
        Public Property Length As Integer = 1
        Public Property Bit As Integer = -1

        <XmlIgnore(), ComponentModel.Browsable(False)>
        Public Property Parent As MemoryArea

        ''' <summary>
        ''' La mappa di questa variabile, da cui una scrittura del master raggiunge l'altro lato.
        ''' </summary>
        <XmlIgnore(), ComponentModel.Browsable(False)>
        Public Property Map As ModbusSlaveMap

        ''' <summary>
        ''' Registri (o bit) occupati a partire da AddressBase1.
        ''' </summary>
        <XmlIgnore(), ComponentModel.Browsable(False)>
        Public ReadOnly Property WordCount As Integer
            Get
                Select Case DataType
                    Case ModbusSlaveDataType.DWordInteger, ModbusSlaveDataType.DWordUnsignedInteger, ModbusSlaveDataType.DWordFloatingPoint
                        Return 2
                    Case ModbusSlaveDataType.ArrayWordInteger, ModbusSlaveDataType.ArrayWordUnsignedInteger
                        Return Math.Max(1, Length)
                    Case ModbusSlaveDataType.ArrayDWordInteger, ModbusSlaveDataType.ArrayDWordUnsignedInteger, ModbusSlaveDataType.ArrayDWordFloatingPoint
                        Return 2 * Math.Max(1, Length)
                    Case Else
                        Return 1
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Converte un valore in parole Modbus (parola alta per prima nei valori a 32 bit).
        ''' </summary>
        Friend Function ToWords(ByVal o As Object) As UShort()
            Dim words(WordCount - 1) As UShort
            Dim isArray As Boolean = DataType >= ModbusSlaveDataType.ArrayWordInteger
            Dim values As IList = If(TypeOf o Is Array, CType(o, IList), New Object() {o})
            Dim size As Integer = If(DataType = ModbusSlaveDataType.DWordInteger OrElse DataType = ModbusSlaveDataType.DWordUnsignedInteger OrElse
                                     DataType = ModbusSlaveDataType.DWordFloatingPoint OrElse DataType >= ModbusSlaveDataType.ArrayDWordInteger, 2, 1)
            For i As Integer = 0 To Math.Min(If(isArray, Length, 1), values.Count) - 1
                Dim v As Object = values(i)
                Select Case DataType
                    Case ModbusSlaveDataType.DWordFloatingPoint, ModbusSlaveDataType.ArrayDWordFloatingPoint
                        Dim u As UInteger = BitConverter.ToUInt32(BitConverter.GetBytes(CSng(v)), 0)
                        words(i * 2) = CUShort(u >> 16)
                        words(i * 2 + 1) = CUShort(u And &HFFFFUI)
                    Case Else
                        Dim l As Long = If(TypeOf v Is Boolean, If(CBool(v), 1L, 0L), CLng(v))
                        If size = 2 Then
                            words(i * 2) = CUShort((l >> 16) And &HFFFFL)
                            words(i * 2 + 1) = CUShort(l And &HFFFFL)
                        Else
                            words(i) = CUShort(l And &HFFFFL)
                        End If
                End Select
            Next
            Return words
        End Function

        ''' <summary>
        ''' Il valore contenuto nelle parole (l'inverso di ToWords); Bit dà un Boolean.
        ''' </summary>
        Friend Function FromWords(ByVal words() As UShort) As Object
            Dim n As Integer = If(DataType >= ModbusSlaveDataType.ArrayWordInteger, Math.Max(1, Length), 1)
            Dim dw = Function(i As Integer) (CUInt(words(i * 2)) << 16) Or words(i * 2 + 1)
            Select Case DataType
                Case ModbusSlaveDataType.Bit
                    ' Senza bit (tipi S7 non convertiti) in un'area registri vale la parola intera.
                    If Parent IsNot Nothing AndAlso Parent.IsRegisterArea Then Return words(0)
                    Return words(0) <> 0
                Case ModbusSlaveDataType.WordInteger : Return CShort(If(words(0) > 32767, CInt(words(0)) - 65536, words(0)))
                Case ModbusSlaveDataType.WordUnsignedInteger : Return words(0)
                Case ModbusSlaveDataType.DWordInteger : Return BitConverter.ToInt32(BitConverter.GetBytes(dw(0)), 0)
                Case ModbusSlaveDataType.DWordUnsignedInteger : Return dw(0)
                Case ModbusSlaveDataType.DWordFloatingPoint : Return BitConverter.ToSingle(BitConverter.GetBytes(dw(0)), 0)
                Case ModbusSlaveDataType.ArrayWordInteger
                    Return Enumerable.Range(0, n).Select(Function(i) CShort(If(words(i) > 32767, CInt(words(i)) - 65536, words(i)))).ToArray()
                Case ModbusSlaveDataType.ArrayWordUnsignedInteger
                    Return words.Take(n).ToArray()
                Case ModbusSlaveDataType.ArrayDWordInteger
                    Return Enumerable.Range(0, n).Select(Function(i) BitConverter.ToInt32(BitConverter.GetBytes(dw(i)), 0)).ToArray()
                Case ModbusSlaveDataType.ArrayDWordUnsignedInteger
                    Return Enumerable.Range(0, n).Select(Function(i) dw(i)).ToArray()
                Case Else
                    Return Enumerable.Range(0, n).Select(Function(i) BitConverter.ToSingle(BitConverter.GetBytes(dw(i)), 0)).ToArray()
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Variabili di un'area di memoria; Add imposta il Parent (anche in deserializzazione).
    ''' </summary>
    Public Class Variables
        Inherits Elenco(Of Variable)

        Friend Sub New(area As MemoryArea)
            MyBase.New(Sub(v, add) v.Parent = If(add, area, Nothing))
        End Sub

        Public Overloads Function Contains(name As String) As Boolean
            Return GetVariable(name) IsNot Nothing
        End Function

        Public Function GetVariable(name As String) As Variable
            Return Me.FirstOrDefault(Function(v) v.Name = name)
        End Function
    End Class
End Namespace
