Imports System.Xml.Serialization

Namespace Modbus
    Public Enum MemoryAreaType
        Coils
        DiscreteInputs
        HoldingRegisters
        InputRegisters
    End Enum

    ''' <summary>
    ''' Area di memoria di uno slave: Size bit o registri a partire dall'indirizzo Modbus (base 1)
    ''' StartAddress. L'immagine dei valori è condivisa tra i thread dei master e quelli del
    ''' driver: ogni accesso avviene in SyncLock sull'area.
    ''' </summary>
    Public Class MemoryArea
        Private mSize As Integer = 100
        Private mRegisters() As UShort
        Private mBits() As Boolean

        Public Property Name As String
        Public Property AreaType As MemoryAreaType = MemoryAreaType.HoldingRegisters
        Public Property StartAddress As UShort = 1

        Public Property Size As Integer
            Get
                Return mSize
            End Get
            Set(value As Integer)
                mSize = value
                SyncLock Me
                    mRegisters = Nothing
                    mBits = Nothing
                End SyncLock
            End Set
        End Property

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property Variables As New Variables(Me)

        <XmlIgnore(), ComponentModel.Browsable(False)>
        Public Property Parent As ModbusSlave

        Public ReadOnly Property IsRegisterArea As Boolean
            Get
                Return AreaType = MemoryAreaType.HoldingRegisters OrElse AreaType = MemoryAreaType.InputRegisters
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function

#Region " Immagine dei valori "
        ''' <summary>
        ''' True se l'area contiene gli indirizzi PDU (base 0) da address a address + count - 1.
        ''' </summary>
        Friend Function Contains(address As Integer, count As Integer) As Boolean
            Return address >= StartAddress - 1 AndAlso address + count <= StartAddress - 1 + mSize
        End Function

        ''' <summary>
        ''' Letture e scritture per indirizzo PDU (base 0); il chiamante tiene il SyncLock.
        ''' </summary>
        Friend Property Word(address As Integer) As UShort
            Get
                If IsRegisterArea Then Return Registers(address - StartAddress + 1)
                Return If(Bits(address - StartAddress + 1), 1US, 0US)
            End Get
            Set(value As UShort)
                If IsRegisterArea Then
                    Registers(address - StartAddress + 1) = value
                Else
                    Bits(address - StartAddress + 1) = value <> 0
                End If
            End Set
        End Property

        Private ReadOnly Property Registers As UShort()
            Get
                If mRegisters Is Nothing Then ReDim mRegisters(mSize - 1)
                Return mRegisters
            End Get
        End Property

        Private ReadOnly Property Bits As Boolean()
            Get
                If mBits Is Nothing Then ReDim mBits(mSize - 1)
                Return mBits
            End Get
        End Property

        ''' <summary>
        ''' Scrive il valore di una variabile nell'immagine (da S7 verso Modbus). Le parti che
        ''' cadono fuori dall'area sono tralasciate.
        ''' </summary>
        Friend Sub WriteValue(v As Variable, o As Object)
            Dim addr As Integer = v.AddressBase1 - 1
            SyncLock Me
                If IsRegisterArea AndAlso v.Bit >= 0 Then
                    If Contains(addr, 1) Then
                        Dim mask As UShort = CUShort(1 << v.Bit)
                        Word(addr) = If(CBool(o), Word(addr) Or mask, Word(addr) And Not mask)
                    End If
                Else
                    Dim words() As UShort = v.ToWords(o)
                    For i As Integer = 0 To words.Length - 1
                        If Contains(addr + i, 1) Then Word(addr + i) = words(i)
                    Next
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Il valore di una variabile letto dall'immagine.
        ''' </summary>
        Friend Function ReadValue(v As Variable) As Object
            Dim addr As Integer = v.AddressBase1 - 1
            SyncLock Me
                If IsRegisterArea AndAlso v.Bit >= 0 Then
                    Return Contains(addr, 1) AndAlso (Word(addr) And (1 << v.Bit)) <> 0
                End If
                Dim words(v.WordCount - 1) As UShort
                For i As Integer = 0 To words.Length - 1
                    If Contains(addr + i, 1) Then words(i) = Word(addr + i)
                Next
                Return v.FromWords(words)
            End SyncLock
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Aree di memoria di uno slave; Add imposta il Parent (anche in deserializzazione).
    ''' </summary>
    Public Class MemoryAreas
        Inherits Elenco(Of MemoryArea)

        Friend Sub New(slave As ModbusSlave)
            MyBase.New(Sub(a, add) If add Then a.Parent = slave)
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As MemoryArea
            Get
                Return Me.FirstOrDefault(Function(a) a.Name = name)
            End Get
        End Property
    End Class
End Namespace
