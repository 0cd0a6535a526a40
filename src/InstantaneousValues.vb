''' <summary>
''' Holds a list of stored variable values that is saved and restored through UserSettingsBase, and
''' looks up the entry that matches a driver variable. RestoreOrEmpty always returns an instance
''' bound to the file, with an empty list when the file is missing or cannot be read. GetValue
''' matches by name first and then requires the data block, data type, type and length to match as
''' well, so an entry stored for a differently defined variable is not returned. InstantaneousValue
''' holds one entry, with clamped ranges and its value kept both as text and as bytes written out in
''' hex.
''' </summary>
<Reflection.Obfuscation(Exclude:=True)>
Public Class InstantaneousValues
    Inherits Landador.Configurazione.UserSettingsBase

#Region " Fields "
    ''' <summary>
    ''' Starts as an empty list, so GetValue on a new instance simply returns Nothing.
    ''' </summary>
    Private mValues As New List(Of InstantaneousValue)
#End Region

#Region " Propertys "
    Public Property Values As List(Of InstantaneousValue)
        Get
            Return mValues
        End Get
        Set(value As List(Of InstantaneousValue))
            mValues = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Shadows hides the base Restore so callers get an InstantaneousValues instance without a
    ''' cast.
    ''' </summary>
    Public Shadows Shared Function Restore(ByVal file As String) As InstantaneousValues
        Return Landador.Configurazione.UserSettingsBase.Restore(Of InstantaneousValues)(file)
    End Function
    Public Shadows Shared Function Restore() As InstantaneousValues
        Return Landador.Configurazione.UserSettingsBase.Restore(Of InstantaneousValues)()
    End Function
    ''' <summary>
    ''' Any exception while reading, for example from a corrupt file, becomes an empty instance that
    ''' still carries the file path.
    ''' </summary>
    Public Overloads Shared Function RestoreOrEmpty(ByVal file As String) As InstantaneousValues
        If IO.File.Exists(file) Then
            Try
                Return Landador.Configurazione.UserSettingsBase.Restore(Of InstantaneousValues)(file)
            Catch ex As Exception
                Return New InstantaneousValues(file)
            End Try
        Else
            Return New InstantaneousValues(file)
        End If
    End Function
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal file As String)
        MyBase.New(file)
    End Sub
#End Region

    ''' <summary>
    ''' Returns at the first entry with the same name. If that entry's layout differs, it returns
    ''' Nothing without checking later entries. For example, a stored "Temp" with DataBlock 1
    ''' against a variable "Temp" with DataBlock 2 gives Nothing.
    ''' </summary>
    Public Function GetValue(ByVal var As Driver.Variabile) As InstantaneousValue
        For Each v As InstantaneousValue In mValues
            If v.Name = var.Name Then
                If v.DataBlock = var.DataBlock AndAlso v.TipoDati = var.TipoDati AndAlso v.Tipo = var.Tipo AndAlso v.Length = var.Length Then
                    Return v
                End If
                Return Nothing
            End If
        Next
        Return Nothing
    End Function

End Class

Public Class InstantaneousValue

#Region " Fields Other "
    Protected mName As String
    ''' <summary>
    ''' Defaults to 1, and the setter maps 0 to 1, so a block number of 0 is never stored.
    ''' </summary>
    Protected mDataBlock As UShort = 1
    Protected mIndirizzo As Integer
    Protected mTipo As Integer
    Protected mTipoDati As Integer
    Protected mBit As Integer
    Protected mLength As Integer = 254

    Protected mValueToString As String
    Protected mValueToByte As Byte()
#End Region

#Region " Propertys "
    Public Property Name As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property
    Public Property DataBlock As UShort
        Get
            Return mDataBlock
        End Get
        Set(value As UShort)
            ' For example, assigning 0 reads back as 1; every other value is kept.
            If value = 0 Then value = 1
            mDataBlock = value
        End Set
    End Property
    Public Property TipoDati As Integer
        Get
            Return mTipoDati
        End Get
        Set(value As Integer)
            mTipoDati = value
        End Set
    End Property
    Public Property Indirizzo As Integer
        Get
            Return mIndirizzo
        End Get
        Set(value As Integer)
            mIndirizzo = value
        End Set
    End Property
    Public Property Bit As Integer
        Get
            Return mBit
        End Get
        Set(value As Integer)
            ' Clamped to 0..7: -3 is stored as 0 and 9 as 7.
            If value < 0 Then value = 0
            If value > 7 Then value = 7
            mBit = value
        End Set
    End Property
    Public Property Tipo As Integer
        Get
            Return mTipo
        End Get
        Set(value As Integer)
            mTipo = value
        End Set
    End Property
    Public Property Length As Integer
        Get
            Return mLength
        End Get
        Set(value As Integer)
            ' Clamped to 1..254 with a default of 254: 0 is stored as 1 and 300 as 254.
            If value < 1 Then value = 1
            If value > 254 Then value = 254
            mLength = value
        End Set
    End Property

    Public Property ValueToString As String
        Get
            Return mValueToString
        End Get
        Set(value As String)
            mValueToString = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw bytes out of the XML; ValueToByteStr carries the same data as hex
    ''' text instead.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property ValueToByte As Byte()
        Get
            Return mValueToByte
        End Get
        Set(value As Byte())
            mValueToByte = value
        End Set
    End Property
    ''' <summary>
    ''' Converts on every access, so reading and writing this property round-trips mValueToByte
    ''' through hex text.
    ''' </summary>
    Public Property ValueToByteStr As String
        Get
            Return Landador.Utils.Converter.BytesToHexString(mValueToByte)
        End Get
        Set(value As String)
            mValueToByte = Landador.Utils.Converter.HexStringToBytes(value)
        End Set
    End Property
#End Region

End Class
