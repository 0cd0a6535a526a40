' Models one PLC variable of a connection: its memory area, data block, byte and bit address,
' datatype and length, plus its current value, status and any pending write. Reading goes through
' ByteToValore, which turns a big-endian device buffer into a typed .NET value. Writing goes
' through WriteValue and setWriteValueIsOk, which turn a requested engineering value into a raw
' value through Scaling and then into big-endian bytes kept in BytesToWrite, with the Scrivi flag
' set for the driver. Setting Status pushes an OPC quality, resets read timing and raises Updated,
' which also notifies the parent Connessione. Changing datatype or length resets the value to a
' typed default through valoreIniziale, and many members depend on the parent connection or the
' global application configuration being in place.
Imports System.Xml.Serialization
Imports System.IO
Imports Landador.Utils.DataTypes
Imports Landador.McLog
Imports System.ComponentModel
Imports Landador.Extensions

Namespace Driver
''' <summary>
''' XML-serializable through public read/write properties, which is also what DeepClone relies on,
''' and exposed to the rest of the program through IVariable.
''' </summary>
Public Class Variabile
    Implements IVariable


#Region "New and Destroy"
    ''' <summary>
    ''' Leaves the datatype at its zero default without calling valoreIniziale, so mValore stays
    ''' Nothing until TipoDati, Datatype or Length is first set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Starts at 1, the same floor the DataBlock setter enforces when given 0.
        mDataBlock = 1
        ' Starts at the 254 maximum, so array and string buffers built before Length is set use
        ' the largest size.
        mLength = MaxStringLenght
        ' A new variable is due for a read at once; Status and Refresh later toggle this flag.
        mToUpdate = True
        ' Scaling is given this instance as its parent; ScalingXML sets the Parent again when a
        ' deserialized Scaling replaces this one.
        mScaling = New Scaling(Me)
    End Sub
#End Region

#Region " Class variables "

    ''' <summary>
    ''' Bounds in milliseconds for a refresh time; the maximum works out to 7 days, 604,800,000 ms.
    ''' </summary>
    Public Const RefreshTimeMin As Integer = 0
    Public Const RefreshTimeMax As Integer = 7 * 24 * 60 * 60 * 1000

    ''' <summary>
    ''' Upper bound enforced by the Length setter for both string characters and array elements.
    ''' </summary>
    Public Const MaxStringLenght As Integer = 254

    Protected mName As String
    Protected mDescription As String
    ''' <summary>
    ''' A value above 0 is treated by the Status setter as registered, which gates the OPC update on
    ''' disconnection.
    ''' </summary>
    Protected mHandle As Integer
    Protected mAttivo As Boolean
    ''' <summary>
    ''' The owning connection; set only through Parent, which accepts nothing but a Connessione or
    ''' Nothing.
    ''' </summary>
    Protected mParent As Connessione
    Protected mDataBlock As UInt16
    Protected mIndirizzo As Integer
    Protected mTipo As Integer
    Protected mTipoDati As Integer
    Protected mBit As Integer ' diretto se 0..7, indiretto se 8..N
    Protected mLength As Integer
    Protected mRefreshTime As Integer

    ''' <summary>
    ''' Holds the scaled value; the Value setter and valoreIniziale both pass through
    ''' Scaling.GetScaledValue before storing here.
    ''' </summary>
    Protected mValore As Object
    ''' <summary>
    ''' Set when WriteValue has encoded a value and is waiting for the driver to send it; cleared by
    ''' InScrittura and on any non-connected Status.
    ''' </summary>
    Protected mScrivi As Boolean
    ''' <summary>
    ''' True while a write is in progress; setting it through InScrittura also clears the Scrivi
    ''' request.
    ''' </summary>
    Protected mInScrittura As Boolean
    Protected mValoreDaScrivere As Object
    ''' <summary>
    ''' Big-endian bytes ready for the device, filled by setWriteValueIsOk through WriteValue and
    ''' dropped when InScrittura goes False.
    ''' </summary>
    Protected mBytesToWrite() As Byte
    ''' <summary>
    ''' The raw, unscaled value matching mBytesToWrite; WriteValue applies it directly in
    ''' simulation.
    ''' </summary>
    Protected mValueToWrite As Object
    Protected mSottoscritta As Boolean

    ''' <summary>
    ''' Nothing (DateTime.MinValue) means no read has been recorded, which MsTrascorsi reports as
    ''' the one-hour cap.
    ''' </summary>
    Protected mLastReadTime As DateTime
    Protected mStato As StatoEnum
    ''' <summary>
    ''' True while the variable is due for a refresh; only a Connesso status clears it.
    ''' </summary>
    Protected mToUpdate As Boolean

    Protected mScaling As Scaling
    Protected mDynamic As Boolean

    ''' <summary>
    ''' Shortcut to the global application object; every configuration lookup below goes through it,
    ''' so this class needs that application to exist.
    ''' </summary>
    Private ReadOnly Property LandadorApplication As Landador.LandadorApplication
        Get
            Return Landador.modMain.LandadorApplication
        End Get
    End Property

    ''' <summary>
    ''' Shortcut to the global logger, used by the Status setter and by WriteValue on a rejected
    ''' value.
    ''' </summary>
    Private ReadOnly Property Logger As Landador.McLog.Log
        Get
            Return Landador.modMain.LandadorApplication.Logger
        End Get
    End Property
#End Region

#Region " Event Updated "
    ''' <summary>
    ''' Raised by OnUpdated after every status change, with empty event arguments.
    ''' </summary>
    Public Event Updated As IVariable.UpdatedEventHandler Implements IVariable.Updated

    ''' <summary>
    ''' Raises Updated to direct subscribers first, then tells the parent connection through
    ''' OnVarChanged; a variable without a parent only raises the event.
    ''' </summary>
    Friend Sub OnUpdated()

        Dim e As EventArgs = System.EventArgs.Empty

        'notify my subscribers
        RaiseEvent Updated(Me, e)

        'notify my parent
        If mParent IsNot Nothing Then mParent.OnVarChanged(Me)

    End Sub
#End Region

#Region " Status methods "

    '--------------------------------------------------------------------------
    ' note: la scrittura dello stato dovrebbe essere solo interno alla dll
    '--------------------------------------------------------------------------
  
    <XmlIgnore> _
    Public Property Status() As StatoEnum
        Get
            Return mStato

        End Get
        Friend Set(ByVal value As StatoEnum)
            ' The whole update is wrapped so that a failing OPC call or subscriber is logged and
            ' swallowed; if it fails before mStato is assigned, the old status is kept.
            Try
                ' reset variables
                If value = StatoEnum.Connesso Then
                    ' A good read marks now as the last read time and clears ToUpdate, so
                    ' MsTrascorsi restarts from 0.
                    mLastReadTime = DateTime.Now
                    mToUpdate = False
                Else
                    ' Any other state clears the read time and flags the variable for update, so
                    ' MsTrascorsi reports the one-hour cap and the next poll rereads it.
                    mLastReadTime = Nothing
                    mToUpdate = True
                End If
                ' Maps each state to an OPC quality: Connesso gives Good, LastKnowValue gives
                ' LastKnownValue, and Disconnesso, Errore and Indefinito give Bad.
                Select Case value

                    Case StatoEnum.Connesso
                        ' UpdateTag runs before mStato is assigned, so anything it reads from
                        ' Status still sees the previous state.
                        LandadorApplicationOpc.UpdateTag(Me, Quality.Good)

                    ' A disconnection only reaches OPC when the variable has a parent and a handle
                    ' above 0, so unregistered variables are skipped.
                    Case StatoEnum.Disconnesso
                        ' update opc only if registered
                        If mParent IsNot Nothing AndAlso mHandle > 0 Then LandadorApplicationOpc.UpdateTag(Me, Quality.Bad)

                    Case StatoEnum.Errore
                        LandadorApplicationOpc.UpdateTag(Me, Quality.Bad)
                        
                    Case StatoEnum.Indefinito
                        LandadorApplicationOpc.UpdateTag(Me, Quality.Bad)

                    Case StatoEnum.LastKnowValue
                        LandadorApplicationOpc.UpdateTag(Me, Quality.LastKnownValue)

                End Select
                ' Stored after the OPC update and before OnUpdated, so Updated subscribers and the
                ' parent already see the new status.
                mStato = value

                ' update var
                OnUpdated()

                ' se non sono connesso non essendoci più connessione sono sicuro che quello che è in scrittura darà un errore
                If value <> StatoEnum.Connesso Then
                    ' Pending write flags are cleared after OnUpdated, so subscribers notified of
                    ' the change still see Scrivi and InScrittura as they were.
                    mScrivi = False
                    mInScrittura = False
                End If

            Catch ex As Exception
                ' The second argument to WriteException is passed through as given; the exception
                ' does not leave the setter.
                Logger.WriteException(ex.ToString, True)

            End Try
        End Set

    End Property

    ''' <summary>
    ''' Records a read without going through Status, then notifies the parent.
    ''' </summary>
    Public Sub SetLastReadTime()
        mLastReadTime = DateTime.Now
        ' Calls the parent with no null check, so this needs a parent connection; without one the
        ' call throws.
        Connessione.OnVarChanged(Me)
    End Sub

    ''' <summary>
    ''' Gives "ConnectionName.VariableName", for example "Plc1.Speed", or an empty string when the
    ''' variable has no parent.
    ''' </summary>
    Friend ReadOnly Property ItemID() As String
        Get
            If Connessione Is Nothing Then Return ""
            Return Connessione.Name + "." + Name
        End Get

    End Property

    ''' <summary>
    ''' Returns the parent's synchronization target, or Nothing without a parent.
    ''' </summary>
    Private ReadOnly Property Target() As System.ComponentModel.ISynchronizeInvoke
        Get
            If mParent Is Nothing Then Return Nothing
            Return mParent.Target
        End Get
    End Property

    ''' <summary>
    ''' Forces the next poll to reread: with the read time cleared, MsTrascorsi returns 3600000 and
    ''' ToUpdate becomes True.
    ''' </summary>
    Public Sub Refresh()
        mLastReadTime = Nothing
        mToUpdate = True
    End Sub

    Public ReadOnly Property ToUpdate As Boolean
        Get
            Return mToUpdate
        End Get
    End Property
#End Region

#Region " My Copy "

    ''' <summary>
    ''' Copies by an XML serialize and deserialize round trip, so only public read/write properties
    ''' not marked XmlIgnore survive; the clone has no parent, a handle of 0, and a value rebuilt by
    ''' valoreIniziale, not the current one.
    ''' </summary>
    Public Function DeepClone() As Variabile
        Dim ms As New System.IO.MemoryStream
        Dim sr As New Xml.Serialization.XmlSerializer(Me.GetType)
        sr.Serialize(ms, Me)

        ' The stream must be rewound after writing or Deserialize would start at its end.
        ms.Position = 0
        Return DirectCast(sr.Deserialize(ms), Variabile)
    End Function

#End Region

#Region " Scaling funcion "
    ''' <summary>
    ''' Always returns a Scaling object, never Nothing; the constructor and ScalingXML keep one in
    ''' place.
    ''' </summary>
    Public ReadOnly Property Scaling() As Scaling
        Get
            Return mScaling
        End Get
    End Property

    ''' <summary>
    ''' propery used for XMLserialization
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlElement(ElementName:="Scaling")> _
    Public Property ScalingXML() As Scaling
        Get
            ' Returning Nothing when scaling is disabled keeps a disabled Scaling element out of
            ' the serialized XML.
            If Me.mScaling.Enabled = True Then
                Return Me.mScaling
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Scaling)
            ' Nothing is replaced by a fresh Scaling so mScaling never becomes Nothing; a supplied
            ' one is reattached to this variable as its parent.
            If value Is Nothing Then
                Me.mScaling = New Scaling(Me)
            Else
                Me.mScaling = value
                Me.mScaling.Parent = Me
            End If
        End Set
    End Property

    ''' <summary>
    ''' return info if var is scaling
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsScaling() As Boolean
        Get
            Return Me.Scaling.Enabled
        End Get
    End Property

    ''' <summary>
    ''' return info if var is scalable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property IsScalable() As Boolean
        Get
            ' Strings, BOOL, CHAR and WCHAR, the TIME and LTIME types and every array type are
            ' treated as not scalable; every other datatype, including numbers, DATE and DTL,
            ' returns True.
            Select Case mTipoDati
                Case ProtocolDataType.TYPE_STRING, ProtocolDataType.TYPE_BOOL _
                    , ProtocolDataType.TYPE_CHAR, ProtocolDataType.TYPE_WCHAR _
                    , ProtocolDataType.TYPE_LTIME, ProtocolDataType.TYPE_TIME, ProtocolDataType.TYPE_WSTRING _
                    , ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_DINT, ProtocolDataType.TYPE_ARRAY_DWORD _
                    , ProtocolDataType.TYPE_ARRAY_INT, ProtocolDataType.TYPE_ARRAY_LINT, ProtocolDataType.TYPE_ARRAY_LREAL _
                    , ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_REAL, ProtocolDataType.TYPE_ARRAY_SINT, ProtocolDataType.TYPE_ARRAY_UDINT _
                    , ProtocolDataType.TYPE_ARRAY_UINT, ProtocolDataType.TYPE_ARRAY_ULINT, ProtocolDataType.TYPE_ARRAY_USINT _
                    , ProtocolDataType.TYPE_ARRAY_WORD
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property

#End Region

#Region " Proprieta' varie "

    Public Property Name() As String Implements IVariable.Name
        Get
            Return mName

        End Get
        Set(ByVal Value As String)
            mName = Value

        End Set
    End Property

    Public Property Description() As String Implements IVariable.Description
        Get
            Return mDescription

        End Get
        Set(ByVal Value As String)
            mDescription = Value

        End Set
    End Property

    Public Property Attivo() As Boolean
        Get
            Return mAttivo

        End Get
        Set(ByVal Value As Boolean)
            mAttivo = Value

        End Set
    End Property
#End Region

#Region " Refresh Time "

    Public Property RefreshTime() As Integer
        Get
            Return mRefreshTime

        End Get
        Set(ByVal Value As Integer)
            mRefreshTime = Value

        End Set
    End Property

    ''' <summary>
    ''' The parent's refresh time wins only when the parent has EnableRefreshTime set; otherwise, or
    ''' without a parent, the variable's own value is used.
    ''' </summary>
    Public ReadOnly Property CurrentRefreshTime() As Integer
        Get
            If mParent Is Nothing Then
                Return mRefreshTime
            ElseIf mParent.EnableRefreshTime Then
                Return mParent.RefreshTime
            Else
                Return mRefreshTime
            End If
        End Get
    End Property
#End Region

#Region " Value "

    <XmlIgnore> _
    Public Property Value() As Object Implements IVariable.Value
        Get
            Return mValore

        End Get
        Set(ByVal Value As Object)
            ' Incoming values are raw device values and are converted by Scaling before storage,
            ' so Value always reads back in scaled units.
            mValore = mScaling.GetScaledValue((Value))

        End Set
    End Property

    Public ReadOnly Property ValoreToString() As String
        Get
            ' Nothing gives an empty string; arrays are joined with ";" inside brackets, for
            ' example {1, 2, 3} gives "[1;2;3]".
            If Not mValore Is Nothing Then
                If IsArray(mValore) Then
                    Dim str As String = "["
                    Dim oData As Array = CType(mValore, Array)
                    ' An empty array returns "[]" here because the trailing-separator trim below
                    ' would otherwise cut the opening bracket.
                    If oData.Length = 0 Then Return "[]"
                    For i As Integer = LBound(oData) To UBound(oData)
                        str += oData.GetValue(i).ToString() + ";"
                    Next
                    ' Drops the last ";" before closing, so "[1;2;3;" becomes "[1;2;3]".
                    str = str.Substring(0, str.Length - 1) + "]"
                    Return str
                Else
                    Return mValore.ToString()
                End If
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Reencodes the current scaled value into device bytes through the same path as a write,
    ''' without touching the pending-write fields; returns Nothing when the value fails validation.
    ''' </summary>
    Public ReadOnly Property ValoreToByte() As Byte()
        Get
            Dim errorStr As String = String.Empty
            Dim byteToWrite() As Byte = Nothing
            Dim valueToWrite As Object = Nothing
            If setWriteValueIsOk(mValore, byteToWrite, valueToWrite, errorStr) = True Then
                Return byteToWrite
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Decodes one read buffer by datatype. Multi-byte values arrive big-endian and are reversed in
    ''' place for BitConverter on a little-endian host, so the caller's array is left reversed
    ''' afterwards. Out-of-range fields throw, as does an unknown datatype.
    ''' </summary>
    Public Function ByteToValore(ByVal bytes() As Byte) As Object
        Dim obj As Object

        ' The buffer must hold at least the size the datatype needs, as given by NumeroBytes; a
        ' shorter one fails with an index error.
        Dim tipoDati As ProtocolDataType = CType(mTipoDati, ProtocolDataType)

        ' interpreta Date and time
        Select Case tipoDati

            Case ProtocolDataType.TYPE_DATE_AND_TIME

                ' Two-digit years below 90 map to the 2000s and the rest to the 1900s, so 5 gives
                ' 2005 and 95 gives 1995, matching the 1990 to 2089 range the write side accepts.
                Dim tmpYear As Integer = BCD2Integer(bytes(0), 0)
                If tmpYear < 90 Then
                    tmpYear = tmpYear + 2000
                Else
                    tmpYear = tmpYear + 1900
                End If
                Dim tmpMonth As Integer = BCD2Integer(bytes(1), 0)
                If tmpMonth < 1 OrElse tmpMonth > 12 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))

                Dim tmpDay As Integer = BCD2Integer(bytes(2), 0)
                If tmpDay < 1 OrElse tmpDay > 31 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))

                Dim tmpHour As Integer = BCD2Integer(bytes(3), 0)
                If tmpHour < 0 OrElse tmpHour > 23 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))

                Dim tmpMinute As Integer = BCD2Integer(bytes(4), 0)
                If tmpMinute < 0 OrElse tmpMinute > 59 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))

                Dim tmpSecond As Integer = BCD2Integer(bytes(5), 0)
                If tmpSecond < 0 OrElse tmpSecond > 59 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))

                ' The last two bytes carry milliseconds times 10 plus a weekday digit; dividing by
                ' 10 drops that digit, so 1234 gives 123 ms.
                Dim tmpMillisecond As Integer = BCD2Integer(bytes(7), bytes(6))
                tmpMillisecond = tmpMillisecond \ 10 ' divide per 10 perchèrappresenta in decine di millisecondi
                If tmpMillisecond < 0 OrElse tmpMillisecond > 999 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))

                ' A day that its month does not hold, such as 31 February, makes this DateTime
                ' constructor throw.
                obj = New DateTime(tmpYear, tmpMonth, tmpDay, tmpHour, tmpMinute, tmpSecond, tmpMillisecond)

            Case ProtocolDataType.TYPE_BOOL

                ' Reads the bit selected by Bit, 0 to 7, from the single byte received.
                obj = Landador.Utils.Converter.GetBit(bytes(0), mBit)

            Case ProtocolDataType.TYPE_BYTE, ProtocolDataType.TYPE_USINT

                obj = bytes(0)

            Case ProtocolDataType.TYPE_SINT

                obj = bytes(0).ToSByte

            Case ProtocolDataType.TYPE_STRING

                Dim str As String
                ' Byte 1 holds the current length and the text starts at byte 2; a length above
                ' Length yields an empty string and not a truncated one.
                Dim len As Integer = bytes(1)
                If len <= Me.Length Then
                    str = Text.Encoding.ASCII.GetString(bytes, 2, len)
                Else
                    str = String.Empty
                End If
                obj = str

            Case ProtocolDataType.TYPE_WSTRING

                Dim str As String
                ' Bytes 2 and 3 hold the character count and UTF-16 text starts at byte 4, two
                ' bytes per character, so a count of 3 reads 6 bytes.
                Dim len As Integer = Landador.Utils.Converter.Bytes_To_Short(bytes(2), bytes(3))
                If len <= Me.Length Then
                    str = Text.Encoding.Unicode.GetString(bytes, 4, len * 2)
                Else
                    str = String.Empty
                End If
                obj = str

            Case ProtocolDataType.TYPE_CHAR
                ' Decodes the whole buffer and keeps only the first character.
                obj = Text.Encoding.ASCII.GetString(bytes)(0)

            Case ProtocolDataType.TYPE_WCHAR
                obj = Text.Encoding.Unicode.GetString(bytes)(0)

            Case ProtocolDataType.TYPE_INT
                ' For a two-byte buffer {&H01, &H02} the reversal gives {&H02, &H01}, which
                ' BitConverter reads as 258.
                Array.Reverse(bytes)
                obj = BitConverter.ToInt16(bytes, 0)

            Case ProtocolDataType.TYPE_WORD, ProtocolDataType.TYPE_UINT
                Array.Reverse(bytes)
                obj = BitConverter.ToUInt16(bytes, 0)

            Case ProtocolDataType.TYPE_DATE
                ' DATE, TIME, LTIME, TIME_OF_DAY, LTIME_OF_DAY, DATE_AND_LTIME and S5TIME are
                ' big-endian like INT or DINT, as the write side sends them.
                Array.Reverse(bytes)
                Dim val As UInt16 = BitConverter.ToUInt16(bytes, 0)
                ' The value counts days from 1 January 1990, so 10 gives 11 January 1990.
                obj = New DateTime(1990, 1, 1).AddDays(val)

            Case ProtocolDataType.TYPE_LINT
                Array.Reverse(bytes)
                obj = BitConverter.ToInt64(bytes, 0)

            Case ProtocolDataType.TYPE_LWORD, ProtocolDataType.TYPE_ULINT
                Array.Reverse(bytes)
                obj = BitConverter.ToUInt64(bytes, 0)

            Case ProtocolDataType.TYPE_DINT
                Array.Reverse(bytes)
                obj = BitConverter.ToInt32(bytes, 0)

            Case ProtocolDataType.TYPE_TIME_OF_DAY
                Array.Reverse(bytes)
                Dim num As Int32 = BitConverter.ToInt32(bytes, 0)
                ' Milliseconds since midnight; the upper bound is one day minus 1 ms, 24 × 3600 ×
                ' 1000 − 1.
                If num < 0 OrElse num > 86399999 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))
                obj = num


            Case ProtocolDataType.TYPE_DATE_AND_LTIME
                Array.Reverse(bytes)
                obj = BitConverter.ToInt64(bytes, 0)

            Case ProtocolDataType.TYPE_DTL
                ' After reversing all 12 bytes, original byte k sits at 11 − k: the big-endian
                ' year lands at 10 and 11 in little-endian order, month at 9, day at 8, weekday at
                ' 7, hour at 6, minute at 5, second at 4, and the nanoseconds at 0 to 3.
                System.Array.Reverse(bytes)
                Dim Year As UInt16 = BitConverter.ToUInt16(bytes, 10)
                Dim Month As Byte = bytes(9)
                Dim Day As Byte = bytes(8)
                Dim DoW As Byte = bytes(7)
                Dim Hour As Byte = bytes(6)
                Dim Minute As Byte = bytes(5)
                Dim Second As Byte = bytes(4)
                Dim LoPart As UInt32 = BitConverter.ToUInt32(bytes, 0)
                ' Nanoseconds become 100 ns ticks, so 1,234,500 ns adds 12,345 ticks; any
                ' remainder below 100 ns is lost.
                LoPart \= 100

                Dim res As DateTime = New System.DateTime(Year, Month, Day, Hour, Minute, Second)
                res = res.AddTicks(LoPart)
                obj = res

            Case ProtocolDataType.TYPE_LTIME_OF_DAY
                Array.Reverse(bytes)
                Dim num As Int64 = BitConverter.ToInt64(bytes, 0)
                ' Nanoseconds since midnight; the bound is one day minus 1 ns.
                If num < 0 OrElse num > 86399999999999 Then Throw New Exception(Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString))
                obj = num

            Case ProtocolDataType.TYPE_TIME
                Array.Reverse(bytes)
                ' The project option picks the form of TIME values: plain milliseconds as an
                ' Int32, or the text from TIME_To_String; the write side parses the same two
                ' forms.
                If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                    obj = BitConverter.ToInt32(bytes, 0)
                Else
                    obj = DriverProtocollo.TIME_To_String(BitConverter.ToInt32(bytes, 0))
                End If


            Case ProtocolDataType.TYPE_LTIME
                Array.Reverse(bytes)
                If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                    obj = BitConverter.ToInt64(bytes, 0)
                Else
                    obj = DriverProtocollo.LTIME_To_String(BitConverter.ToInt64(bytes, 0))
                End If

            Case ProtocolDataType.TYPE_S5TIME
                Array.Reverse(bytes)
                ' Converts the 16-bit encoded S5TIME word into milliseconds through
                ' DriverProtocollo.
                obj = DriverProtocollo.S5Time_To_Millisecons(BitConverter.ToUInt16(bytes, 0))

            Case ProtocolDataType.TYPE_BCD
                Array.Reverse(bytes)
                ' After the reversal the two BCD bytes are passed to BCD2Integer in that order.
                obj = BCD2Integer(bytes(0), bytes(1))

            Case ProtocolDataType.TYPE_DWORD, ProtocolDataType.TYPE_UDINT
                Array.Reverse(bytes)
                obj = BitConverter.ToUInt32(bytes, 0)

            Case ProtocolDataType.TYPE_REAL
                Array.Reverse(bytes)
                obj = BitConverter.ToSingle(bytes, 0)

            Case ProtocolDataType.TYPE_LREAL
                Array.Reverse(bytes)
                obj = BitConverter.ToDouble(bytes, 0)

            Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_USINT
                ' Returned as is, so the value shares the caller's buffer.
                obj = bytes

            Case ProtocolDataType.TYPE_ARRAY_SINT
                ' Each byte is reinterpreted as a signed byte, for example 255 becomes −1.
                Dim arrDATA(bytes.Length - 1) As SByte
                For j As Integer = 0 To bytes.Length - 1
                    arrDATA(j) = bytes(j).ToSByte
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_INT
                Dim i As Integer
                ' Element count comes from Length, not from the buffer size, so the buffer must
                ' hold at least Length × 2 bytes.
                Dim arrDATA(Length - 1) As Int16
                Dim tmp(1) As Byte

                For i = 0 To arrDATA.Length - 1
                    ' Swaps each big-endian pair into host order, so {&H00, &H05} yields 5; the
                    ' wider array types below do the same per element with 4 or 8 bytes.
                    tmp(1) = bytes(i * 2)
                    tmp(0) = bytes(i * 2 + 1)
                    arrDATA(i) = BitConverter.ToInt16(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_UINT

                Dim i As Integer
                Dim arrDATA(Length - 1) As UInt16
                Dim tmp(1) As Byte

                For i = 0 To arrDATA.Length - 1
                    tmp(1) = bytes(i * 2)
                    tmp(0) = bytes(i * 2 + 1)
                    arrDATA(i) = BitConverter.ToUInt16(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_DINT

                Dim i As Integer
                Dim arrDATA(Length - 1) As Int32
                Dim tmp(3) As Byte

                For i = 0 To arrDATA.Length - 1
                    tmp(3) = bytes(i * 4)
                    tmp(2) = bytes(i * 4 + 1)
                    tmp(1) = bytes(i * 4 + 2)
                    tmp(0) = bytes(i * 4 + 3)
                    arrDATA(i) = BitConverter.ToInt32(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_UDINT

                Dim i As Integer
                Dim arrDATA(0 To Length - 1) As UInt32
                Dim tmp(0 To 3) As Byte

                For i = 0 To arrDATA.Length - 1
                    tmp(3) = bytes(i * 4)
                    tmp(2) = bytes(i * 4 + 1)
                    tmp(1) = bytes(i * 4 + 2)
                    tmp(0) = bytes(i * 4 + 3)
                    arrDATA(i) = BitConverter.ToUInt32(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_LINT

                Dim i As Integer
                Dim arrDATA(0 To Length - 1) As Long
                Dim tmp(0 To 7) As Byte

                For i = 0 To arrDATA.Length - 1

                    ' 8-byte elements are copied out and reversed whole rather than byte by byte.
                    Array.Copy(bytes, i * 8, tmp, 0, 8)
                    Array.Reverse(tmp)
                    arrDATA(i) = BitConverter.ToInt64(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_ULINT

                Dim i As Integer
                Dim arrDATA(0 To Length - 1) As ULong
                Dim tmp(0 To 7) As Byte

                For i = 0 To arrDATA.Length - 1

                    Array.Copy(bytes, i * 8, tmp, 0, 8)
                    Array.Reverse(tmp)
                    arrDATA(i) = BitConverter.ToUInt64(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_REAL

                Dim i As Integer
                Dim arrDATA(0 To Length - 1) As Single
                Dim tmp(0 To 3) As Byte

                For i = 0 To arrDATA.Length - 1

                    tmp(3) = bytes(i * 4)
                    tmp(2) = bytes(i * 4 + 1)
                    tmp(1) = bytes(i * 4 + 2)
                    tmp(0) = bytes(i * 4 + 3)
                    arrDATA(i) = BitConverter.ToSingle(tmp, 0)
                Next
                obj = arrDATA

            Case ProtocolDataType.TYPE_ARRAY_LREAL

                Dim i As Integer
                Dim arrDATA(0 To Length - 1) As Double
                Dim tmp(0 To 7) As Byte

                For i = 0 To arrDATA.Length - 1

                    Array.Copy(bytes, i * 8, tmp, 0, 8)
                    Array.Reverse(tmp)
                    arrDATA(i) = BitConverter.ToDouble(tmp, 0)
                Next
                obj = arrDATA

            Case Else
                ' Any datatype without a case, ARRAY_WCHAR style or unknown IDs, is rejected with
                ' an exception rather than a default value.
                Throw New Exception(Landador.Risorse.TestiS7.BadDatatype)

        End Select

        Return obj

    End Function

    ' dichiara se la variabile e' in scrittura
    <XmlIgnore> _
    Public ReadOnly Property Scrivi() As Boolean
        Get
            Return mScrivi
        End Get
    End Property

    ' dichiara se la variabile  e' in scrittura
    <XmlIgnore> _
    Public Overridable Property InScrittura() As Boolean
        Get
            Return mInScrittura

        End Get
        Set(ByVal Value As Boolean)
            ' Starting a write clears the Scrivi request so the same value is not picked up twice;
            ' ending it, with False, also drops the encoded payload.
            mInScrittura = Value
            mScrivi = False
            If Not Value Then
                mValueToWrite = Nothing
                mBytesToWrite = Nothing
            End If
        End Set
    End Property

    <XmlIgnore> _
    Public ReadOnly Property BytesToWrite() As Byte()
        Get
            Return mBytesToWrite
        End Get
    End Property

    ''' <summary>
    ''' Raw value kept with BytesToWrite; it is Nothing after InScrittura is set to False.
    ''' </summary>
    Public ReadOnly Property ValueToWrite() As Object
        Get
            Return mValueToWrite
        End Get
    End Property

    ''' <summary>
    ''' Validates and encodes the value into mBytesToWrite and mValueToWrite. A real connection only
    ''' gets the Scrivi flag, leaving the send to whoever polls it, while a simulated one applies
    ''' the value and reports Connesso straight away. Rejected values are logged with the reason and
    ''' return False.
    ''' </summary>
    Public Function WriteValue(ByRef value As Object) As Boolean Implements IVariable.WriteValue
        ' test if value is valid
        Dim errorStr As String = String.Empty
        If setWriteValueIsOk(value, mBytesToWrite, mValueToWrite, errorStr) = True Then
            ' Needs a parent connection, since IsSimulation is read without a null check.
            If Me.Connessione.IsSimulation = True Then
                ' mValueToWrite is the raw value, so passing it through the Value setter rescales
                ' it to engineering units, as a real read would.
                Me.Value = mValueToWrite
                Me.Status = StatoEnum.Connesso
            Else
                ' The bytes stay in mBytesToWrite until InScrittura is set to False.
                mScrivi = True
            End If
            Return True
        Else
            mScrivi = False
            Logger.WriteError(Name + " - Write Value(" & Landador.Utils.Converter.AllToString(value) & "): " & errorStr, True)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Encodes value for the current datatype. Scaling.GetRowValue first turns it into a raw value;
    ''' each case then fills valueToWrite with the typed raw value and bytesToWrite with host-order
    ''' bytes, or sets errorStr. Any exception becomes errorStr, and success ends with one reversal
    ''' of the whole buffer into device order.
    ''' </summary>
    Private Function setWriteValueIsOk(ByVal value As Object, ByRef bytesToWrite() As Byte, ByRef valueToWrite As Object, ByRef errorStr As String) As Boolean

        ' init return values
        errorStr = String.Empty
        ' se scalato fa il valore richiesto (es. 10°C) calcola il valore grezzo (es: 150)
        Dim tipoDati As ProtocolDataType = CType(mTipoDati, ProtocolDataType)
        Try
            Dim rowValue As Object = mScaling.GetRowValue(value)
            Select Case tipoDati
                ' Text longer than Length is cut to Length characters rather than rejected.
                Case ProtocolDataType.TYPE_STRING
                    Dim s As String = CStr(rowValue)
                    If s.Length > mLength Then s = s.Substring(0, mLength)
                    valueToWrite = s
                    ' Layout is max length, actual length, then the ASCII text padded with zeros;
                    ' with Length 10, "HELLO" gives 12 bytes, 10, 5, "HELLO" and five zeros, the
                    ' same size NumeroBytes reports.
                    Dim buffer(0 To mLength + 2 - 1) As Byte
                    buffer(0) = mLength
                    buffer(1) = s.Length
                    Array.Copy(Text.Encoding.ASCII.GetBytes(s), 0, buffer, 2, s.Length)
                    ' Reversed here and again at the end, so the two reversals cancel and the
                    ' buffer goes out in the order just built.
                    Array.Reverse(buffer)
                    bytesToWrite = buffer
                Case ProtocolDataType.TYPE_WSTRING
                    Dim s As String = CStr(rowValue)
                    If s.Length > mLength Then s = s.Substring(0, mLength)
                    valueToWrite = s
                    ' Four header bytes, with the character count in bytes 2 and 3, then UTF-16
                    ' text, giving Length × 2 + 4 bytes as in NumeroBytes.
                    Dim buffer(0 To mLength * 2 + 4 - 1) As Byte
                    buffer(0) = 0
                    buffer(1) = 0
                    buffer(2) = LoByte(s.Length)
                    buffer(3) = HiByte(s.Length)
                    Array.Copy(Text.Encoding.Unicode.GetBytes(s), 0, buffer, 4, s.Length * 2)
                    Array.Reverse(buffer)
                    bytesToWrite = buffer
                Case ProtocolDataType.TYPE_BOOL
                    valueToWrite = CBool(rowValue)
                    ' A Boolean converts to a single byte, 1 or 0.
                    bytesToWrite = BitConverter.GetBytes(CBool(rowValue))
                Case ProtocolDataType.TYPE_BYTE, ProtocolDataType.TYPE_USINT
                    valueToWrite = CByte(rowValue)
                    bytesToWrite = New Byte() {CByte(rowValue)}
                Case ProtocolDataType.TYPE_SINT
                    valueToWrite = CSByte(rowValue)
                    bytesToWrite = New Byte() {CSByte(rowValue).ToByte}
                Case ProtocolDataType.TYPE_CHAR
                    Dim s As String = CStr(rowValue)
                    ' An empty string throws here and is reported through errorStr.
                    valueToWrite = s.Chars(0)
                    bytesToWrite = Text.Encoding.ASCII.GetBytes(New Char() {s.Chars(0)})
                Case ProtocolDataType.TYPE_INT
                    valueToWrite = CShort(rowValue)
                    ' 258 gives {&H02, &H01} on a little-endian host, and the final reversal sends
                    ' {&H01, &H02}; the other scalar number cases work the same way.
                    bytesToWrite = BitConverter.GetBytes(CShort(rowValue))
                Case ProtocolDataType.TYPE_DATE_AND_TIME
                    Dim d As Date = CDate(rowValue)
                    ' The range matches the two-digit year rule on the read side, 1990 to 2089.
                    If d >= New Date(1990, 1, 1) AndAlso d <= New Date(2089, 12, 31) Then
                        Dim buffer(0 To 7) As Byte
                        Dim tmp As Byte() = Integer2BCD(d.Year Mod 100)
                        buffer(0) = tmp(0)
                        tmp = Integer2BCD(d.Month)
                        buffer(1) = tmp(0)
                        tmp = Integer2BCD(d.Day)
                        buffer(2) = tmp(0)
                        tmp = Integer2BCD(d.Hour)
                        buffer(3) = tmp(0)
                        tmp = Integer2BCD(d.Minute)
                        buffer(4) = tmp(0)
                        tmp = Integer2BCD(d.Second)
                        buffer(5) = tmp(0)
                        ' Packs milliseconds times 10 plus the weekday, with Sunday as 1, into
                        ' four BCD digits: 123 ms on a Wednesday gives 1234.
                        tmp = Integer2BCD(d.Millisecond * 10 + d.DayOfWeek + 1)
                        buffer(6) = tmp(1)
                        buffer(7) = tmp(0)

                        valueToWrite = d
                        Array.Reverse(buffer)
                        bytesToWrite = buffer
                    Else
                        errorStr = Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString)
                    End If
                Case ProtocolDataType.TYPE_DATE
                    Dim d As Date = CDate(rowValue)
                    If d >= New Date(1990, 1, 1) AndAlso d <= New Date(2168, 12, 31) Then
                        ' Counts days from 1 January 1990 ignoring the time of day; the 2168 upper
                        ' bound keeps the count within a UInt16.
                        Dim num As UInt16 = CType(((d.Date - New Date(1990, 1, 1)).TotalDays), UInt16)
                        valueToWrite = num
                        bytesToWrite = BitConverter.GetBytes(num)
                    Else
                        errorStr = Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString)
                    End If

                Case ProtocolDataType.TYPE_TIME_OF_DAY
                    Dim num As Integer = CInt(rowValue)

                    ' Must stay between 0 and one day minus 1 ms, the same bound the read side
                    ' checks.
                    If num < 0 OrElse num > 86399999 Then
                        errorStr = Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString)
                    Else
                        valueToWrite = num
                        bytesToWrite = BitConverter.GetBytes(num)
                    End If

                Case ProtocolDataType.TYPE_LTIME_OF_DAY
                    Dim num As Int64 = CLng(rowValue)

                    If num < 0 OrElse num > 86399999999999 Then
                        errorStr = Landador.Risorse.TestiS7.OutOfRange.FormatWith(tipoDati.ToString)
                    Else
                        valueToWrite = num
                        bytesToWrite = BitConverter.GetBytes(num)
                    End If

                Case ProtocolDataType.TYPE_DATE_AND_LTIME
                    Dim num As Int64 = CLng(rowValue)

                    valueToWrite = num
                    bytesToWrite = BitConverter.GetBytes(num)

                ' Builds the 12 bytes in device order, year big-endian then one byte each for
                ' month, day, weekday, hour, minute and second, then nanoseconds big-endian; the
                ' two reversals that follow cancel out.
                Case ProtocolDataType.TYPE_DTL
                    Dim d As Date = CDate(rowValue)
                    valueToWrite = d
                    Dim buffer(0 To 11) As Byte
                    Dim tmp As Byte()
                    tmp = BitConverter.GetBytes(CType(d.Year, UInt16))
                    ' reverse year
                    buffer(0) = tmp(1)
                    buffer(1) = tmp(0)
                    buffer(2) = d.Month
                    buffer(3) = d.Day
                    ' DayOfWeek counts Sunday as 0, so adding 1 gives Sunday as 1.
                    buffer(4) = d.DayOfWeek + 1   ' in TIA 1=Sunday
                    buffer(5) = d.Hour
                    buffer(6) = d.Minute
                    buffer(7) = d.Second
                    Dim tmpDt As New System.DateTime(d.Year, d.Month, d.Day, d.Hour, d.Minute, d.Second)
                    ' The sub-second ticks times 100 give nanoseconds, so 0.5 s, 5,000,000 ticks,
                    ' becomes 500,000,000.
                    tmp = BitConverter.GetBytes(CType(((d.Ticks - tmpDt.Ticks) * 100), UInt32))
                    ' reverse nanosecondes
                    buffer(8) = tmp(3)
                    buffer(9) = tmp(2)
                    buffer(10) = tmp(1)
                    buffer(11) = tmp(0)

                    Array.Reverse(buffer)
                    bytesToWrite = buffer

                Case ProtocolDataType.TYPE_WORD, ProtocolDataType.TYPE_UINT
                    valueToWrite = CUShort(rowValue)
                    bytesToWrite = BitConverter.GetBytes(CUShort(rowValue))
                Case ProtocolDataType.TYPE_BCD
                    ' valueToWrite keeps the plain integer while the bytes come from Integer2BCD.
                    valueToWrite = CInt((rowValue))
                    bytesToWrite = Integer2BCD(CInt(rowValue))
                Case ProtocolDataType.TYPE_DINT
                    valueToWrite = CInt((rowValue))
                    bytesToWrite = BitConverter.GetBytes(CInt(rowValue))
                Case ProtocolDataType.TYPE_LINT
                    valueToWrite = CLng((rowValue))
                    bytesToWrite = BitConverter.GetBytes(CLng(rowValue))
                Case ProtocolDataType.TYPE_LWORD, ProtocolDataType.TYPE_ULINT
                    valueToWrite = CULng((rowValue))
                    bytesToWrite = BitConverter.GetBytes(CULng(rowValue))

                Case ProtocolDataType.TYPE_S5TIME
                    ' valueToWrite ends up as the encoded S5TIME word, not the millisecond count.
                    valueToWrite = DriverProtocollo.Millisecons_To_S5Time(CInt(rowValue))
                    Dim num As UInt16 = CType(valueToWrite, UInt16)
                    bytesToWrite = BitConverter.GetBytes(num)

                Case ProtocolDataType.TYPE_TIME
                    ' Accepts an integer of milliseconds or, with the text option, a string parsed
                    ' by String_To_TIME; the LTIME case mirrors this with 64-bit values.
                    If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                        Dim num As Integer = CInt(rowValue)
                        valueToWrite = num
                        bytesToWrite = BitConverter.GetBytes(num)
                    Else
                        valueToWrite = DriverProtocollo.String_To_TIME(CStr(rowValue))
                        Dim num As Int32 = CType(valueToWrite, Integer)
                        bytesToWrite = BitConverter.GetBytes(num)
                    End If

                Case ProtocolDataType.TYPE_LTIME
                    If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                        Dim num As Int64 = CLng(rowValue)
                        valueToWrite = num
                        bytesToWrite = BitConverter.GetBytes(num)
                    Else
                        valueToWrite = DriverProtocollo.String_To_LTIME(CStr(rowValue))
                        Dim num As Int64 = CType(valueToWrite, Int64)
                        bytesToWrite = BitConverter.GetBytes(num)
                    End If

                Case ProtocolDataType.TYPE_DWORD, ProtocolDataType.TYPE_UDINT
                    valueToWrite = CUInt((rowValue))
                    bytesToWrite = BitConverter.GetBytes(CUInt(rowValue))
                Case ProtocolDataType.TYPE_REAL
                    valueToWrite = CSng((rowValue))
                    bytesToWrite = BitConverter.GetBytes(CSng(rowValue))
                Case ProtocolDataType.TYPE_LREAL
                    valueToWrite = CDbl((rowValue))
                    bytesToWrite = BitConverter.GetBytes(CDbl(rowValue))
                Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_USINT
                    ' Accepts either a ";" separated string of numbers or an already typed array;
                    ' anything else is rejected as a bad datatype, and a null value fails on
                    ' GetType and is reported through errorStr.
                    If rowValue.GetType Is GetType(String) Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            ' valueToWrite is sized to Length and padded with zeros, while
                            ' bytesToWrite holds only the elements given: with Length 4, "1;2"
                            ' gives a value of {1, 2, 0, 0} and 2 bytes.
                            Dim objarray(0 To mLength - 1) As Byte
                            Dim objByte(0 To s.Length - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CByte(s(i))
                                objByte(i) = objarray(i)
                            Next
                            ' Reversed here and again at the end, so the bytes go out in input
                            ' order.
                            Array.Reverse(objByte)
                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf rowValue.GetType Is GetType(Byte()) Then
                        ' passa array gia' formattato Byte
                        Dim s() As Byte = DirectCast(rowValue, Byte())
                        ' The same array is both reversed in place and used for value and bytes,
                        ' so the final reversal below puts both back in input order.
                        If s.Length <= mLength Then
                            Array.Reverse(s)
                            valueToWrite = s
                            bytesToWrite = s
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If
                Case ProtocolDataType.TYPE_ARRAY_SINT
                    If rowValue.GetType Is GetType(String) Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        ' Each signed element is stored as its two's-complement byte, so −1 is
                        ' sent as 255.
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As SByte
                            Dim objByte(0 To s.Length - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CSByte(s(i))
                                objByte(i) = (objarray(i)).ToByte
                            Next
                            Array.Reverse(objByte)
                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf rowValue.GetType Is GetType(SByte()) Then
                        Dim s() As SByte = DirectCast(rowValue, SByte())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objByte(i) = (s(i)).ToByte
                            Next
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If
                Case ProtocolDataType.TYPE_ARRAY_INT
                    ' Each element is made big-endian first and the whole buffer is then reversed;
                    ' the final reversal undoes the second step, so "1;2" goes out as {0, 1, 0,
                    ' 2}. The wider array types below repeat this per element with 4 or 8 bytes.
                    If rowValue.GetType Is GetType(String) Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            ' Padded to Length like the other array cases, with only the given
                            ' elements encoded.
                            Dim objarray(0 To mLength - 1) As Int16
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 2 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CShort(s(i))
                                ' trasforma e reverse
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)

                                Array.Copy(tmp, 0, objByte, i * 2, 2)

                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf rowValue.GetType Is GetType(Int16()) Then
                        Dim s() As Int16 = DirectCast(rowValue, Int16())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 2 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 2, 2)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If

                Case ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_UINT

                    If rowValue.GetType Is GetType(String) Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As UInt16
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 2 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CUShort(s(i))
                                ' trasforma e reverse
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 2, 2)

                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf rowValue.GetType Is GetType(UInt16()) Then
                        Dim s() As UInt16 = DirectCast(rowValue, UInt16())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 2 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 2, 2)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If

                Case ProtocolDataType.TYPE_ARRAY_DINT

                    If rowValue.GetType Is GetType(String) Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As Int32
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 4 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CInt(s(i))
                                ' trasforma e reverse
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)

                                Array.Copy(tmp, 0, objByte, i * 4, 4)

                            Next
                            ' invert bytes
                            Array.Reverse(objByte)

                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf rowValue.GetType Is GetType(Int32()) Then
                        Dim s() As Int32 = DirectCast(rowValue, Int32())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 4 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 4, 4)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If
                Case ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_UDINT
                    If rowValue.GetType Is GetType(String) Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As UInt32
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 4 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CUInt(s(i))
                                ' trasforma e reverse
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)

                                Array.Copy(tmp, 0, objByte, i * 4, 4)

                            Next
                            ' invert bytes
                            Array.Reverse(objByte)

                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf rowValue.GetType Is GetType(UInt32()) Then
                        Dim s() As UInt32 = DirectCast(rowValue, UInt32())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 4 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 4, 4)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If
                Case ProtocolDataType.TYPE_ARRAY_LINT
                    ' TypeOf also matches derived types, which for these sealed .NET types behaves
                    ' like the GetType checks used in the cases above.
                    If TypeOf (rowValue) Is String Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As Int64
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 8 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CLng(s(i))
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)

                                Array.Copy(tmp, 0, objByte, i * 8, 8)

                            Next
                            ' invert bytes
                            Array.Reverse(objByte)

                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf TypeOf (rowValue) Is Int64() Then
                        Dim s() As Int64 = DirectCast(rowValue, Int64())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 8 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 8, 8)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If

                Case ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_ULINT
                    If TypeOf (rowValue) Is String Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As UInt64
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 8 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CULng(s(i))
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 8, 8)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf TypeOf (rowValue) Is UInt64() Then
                        Dim s() As UInt64 = DirectCast(rowValue, UInt64())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 8 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 8, 8)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If

                Case ProtocolDataType.TYPE_ARRAY_REAL
                    If TypeOf (rowValue) Is String Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As Single
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 4 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CSng(s(i))
                                ' trasforma e reverse
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)

                                Array.Copy(tmp, 0, objByte, i * 4, 4)

                            Next
                            ' invert bytes
                            Array.Reverse(objByte)

                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf TypeOf (rowValue) Is Single() Then
                        Dim s() As Single = DirectCast(rowValue, Single())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 4 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 4, 4)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If

                Case ProtocolDataType.TYPE_ARRAY_LREAL
                    If TypeOf (rowValue) Is String Then
                        ' passa string contenente numeri Byte separati da ;
                        Dim s() As String = rowValue.ToString.Split(New Char() {";"c})
                        If s.Length <= mLength Then
                            Dim objarray(0 To mLength - 1) As Double
                            Dim tmp() As Byte
                            Dim objByte(0 To s.Length * 8 - 1) As Byte
                            For i As Integer = 0 To s.Length - 1
                                objarray(i) = CDbl(s(i))
                                tmp = BitConverter.GetBytes(objarray(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 8, 8)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = objarray
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    ElseIf TypeOf (rowValue) Is Double() Then
                        Dim s() As Double = DirectCast(rowValue, Double())
                        If s.Length <= mLength Then
                            Dim objByte(0 To s.Length * 8 - 1) As Byte
                            Dim tmp() As Byte
                            For i As Integer = 0 To s.Length - 1
                                tmp = BitConverter.GetBytes(s(i))
                                Array.Reverse(tmp)
                                Array.Copy(tmp, 0, objByte, i * 8, 8)
                            Next
                            ' invert bytes
                            Array.Reverse(objByte)
                            valueToWrite = s
                            bytesToWrite = objByte
                        Else
                            errorStr = Landador.Risorse.TestiS7.BadDataTooManyElements
                        End If
                    Else
                        errorStr = Landador.Risorse.TestiS7.BadDatatype
                    End If
                Case Else
                    errorStr = Landador.Risorse.TestiS7.BadDatatype
            End Select

        Catch ex As Exception
            ' An exception's message becomes the error text, so conversion failures such as an
            ' unparsable number come back as False, not as an exception.
            errorStr = ex.Message
        End Try
        ' Returning here skips the final reversal; the out buffer may then hold partial data or
        ' Nothing.
        If Not errorStr.IsEmptyOrWhiteSpace() Then
            Return False
        End If
        ' Turns the host-order bytes built above into the device's big-endian order; the cases
        ' that reverse earlier do so to cancel this step.
        Array.Reverse(bytesToWrite)
        Return True
    End Function

#End Region

#Region " Sottoscritta "
    <XmlIgnore> _
    Public Property Subscribed() As Boolean Implements IVariable.Subscribed
        Get
            Return mSottoscritta
        End Get
        Set(ByVal Value As Boolean)
            mSottoscritta = Value
        End Set
    End Property
#End Region

#Region " DataBlock "
    Public Property DataBlock() As UInt16
        Get
            Return mDataBlock
        End Get
        Set(ByVal Value As UInt16)
            ' Data block 0 is stored as 1.
            If Value = 0 Then Value = 1

            mDataBlock = Value
        End Set
    End Property
#End Region

#Region " Bit "
    Public Property Bit() As Integer
        Get
            Return mBit
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to a byte's bits, so 9 becomes 7 and −1 becomes 0.
            If Value < 0 Then Value = 0
            If Value > 7 Then Value = 7

            mBit = Value
        End Set
    End Property

    Public ReadOnly Property BitToString() As String
        Get
            ' The bit is shown only for BOOL variables; for other types it still affects Key but
            ' not the display text.
            If TipoDati = ProtocolDataType.TYPE_BOOL Then
                Return mBit.ToString
            End If
            Return String.Empty
        End Get
    End Property
#End Region

#Region " Tipo Dati "

    Public Property Tipo() As Integer
        Get
            Return mTipo
        End Get
        Set(ByVal Value As Integer)
            mTipo = Value
        End Set
    End Property

    Public ReadOnly Property TipoToString() As String
        Get
            ' The area name comes from the configuration's area list; a lookup failure yields
            ' "Type Error" through strTipo.
            Return strTipo(mTipo)
        End Get
    End Property

    Public Property TipoDati() As Integer
        Get
            Return mTipoDati
        End Get
        Set(ByVal Value As Integer)
            ' Changing the type resets the value to that type's default, discarding the current
            ' value.
            mTipoDati = Value

            ' inizializza con il valore giusto
            valoreIniziale()
        End Set

    End Property

    ''' <summary>
    ''' Another view of the same field as TipoDati, typed as the enum for IVariable, with the same
    ''' reset on set.
    ''' </summary>
    Public Property Datatype() As ProtocolDataType Implements IVariable.Datatype
        Get
            Return mTipoDati
        End Get
        Set(Value As ProtocolDataType)
            mTipoDati = Value
            ' inizializza con il valore giusto
            valoreIniziale()
        End Set

    End Property

#End Region

#Region " Indirizzo "
    Public Property Indirizzo() As Integer
        Get
            Return mIndirizzo
        End Get
        Set(ByVal Value As Integer)
            mIndirizzo = Value
        End Set
    End Property

    ' serve per comparare piu' velocemente gli indirizzi
    ' Formato: MMMDDDDDIIIIIIIB
    '   M - Memoria da 0 a 255
    '   D - DB da 0 a 99999
    '   I - Indirizzo byte da 0 a 9999999
    '   B - Indirizzo bit da 0 a 7
    '   tot=25
    Friend ReadOnly Property IndirizzoCompare() As String
        Get
            ' Builds area text, then for data blocks the five-digit DB number and ".", then the
            ' address in bits as seven digits: a BOOL at DB 12, byte 3, bit 5 gives the area text
            ' followed by "00012.0000029".
            Dim tmp As String = String.Empty

            ' Reads the CPU type from the parent, so a parent connection is needed.
            tmp += DriverProtocollo.ProtocolAreaToString(CType(mTipo, ProtocolArea), Connessione.CpuType)

            If mTipo = ProtocolArea.DataBlock Then
                tmp += mDataBlock.ToString("00000") + "."
            End If

            ' Byte address times 8; only BOOL adds its bit, so a non-BOOL always lands on a
            ' multiple of 8.
            Dim bitAddr As Integer = mIndirizzo * 8

            If mTipoDati = ProtocolDataType.TYPE_BOOL Then
                bitAddr += mBit
            End If

            tmp += (bitAddr).ToString("0000000")

            Return tmp
        End Get
    End Property

#End Region

#Region "indirizzamento"
    Public ReadOnly Property NotazioneSiemens() As String
        Get
            ' Uses the parent's CPU type, so it needs a parent connection.
            Return NotazioneSiemens(mParent.CpuType)
        End Get
    End Property

    Public ReadOnly Property NotazioneSiemens(cpuType As CpuTypes) As String
        Get
            Dim s As String = String.Empty
            Dim sBit As String = String.Empty
            Dim sBytes As String = String.Empty
            ' Builds an address text such as area, optional DB part, datatype text and " byte" or
            ' " byte.bit" for BOOL.
            Dim area As ProtocolArea = CType(mTipo, ProtocolArea)

            ' AREA
            s += DriverProtocollo.ProtocolAreaToString(area, cpuType)
            ' DB
            Dim isS71200Or1500 As Boolean = (cpuType <> CpuTypes.S7_200 AndAlso cpuType <> CpuTypes.Logo)

            ' The DB part is skipped for the S7_200 and Logo CPU types.
            If area = ProtocolArea.DataBlock Then
                ' include DB number if family is not S7 200 or Logo
                If isS71200Or1500 Then
                    s += mDataBlock & "." & s
                End If
            End If


            Select Case CType(mTipoDati, ProtocolDataType)

                ' BOOL shows the datatype text only in data blocks, then " byte.bit", for example
                ' " 3.5".
                Case ProtocolDataType.TYPE_BOOL
                    ' TIPO DI DATI
                    If mTipo = ProtocolArea.DataBlock Then
                        s += DriverProtocollo.ProtocolDataTypeToString(CType(mTipoDati, ProtocolDataType))
                    End If
                    s += " " + mIndirizzo.ToString
                    s += "." & mBit
                Case Else
                    ' Counter and timer addresses show no datatype text, only the number.
                    If area <> ProtocolArea.Counter AndAlso area <> ProtocolArea.Timer Then
                        ' TIPO DI DATI
                        s += DriverProtocollo.ProtocolDataTypeToString(CType(mTipoDati, ProtocolDataType))
                    End If
                    s += " " + mIndirizzo.ToString
            End Select
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Default form of NotazioneSiemens(cpuType): var(cpuType) gives the address text.
    ''' </summary>
    Default Public ReadOnly Property Item(cpuType As CpuTypes) As String
        Get
            ' Lets callers write variable(cpuType) as a short form for the address text.
            Return NotazioneSiemens(cpuType)
        End Get
    End Property

    Public ReadOnly Property ProtocolAreaToString() As String
        Get
            ' Area text, with the DB number appended for data blocks unless the parent reports an
            ' S7-200 type; needs a parent connection.
            Dim area As Byte = CType(mTipo, Byte)
            Dim s As String = DriverProtocollo.ProtocolAreaToString(CType(area, ProtocolArea), Connessione.CpuType)
            If area = ProtocolArea.DataBlock AndAlso Connessione.IsS7200Type = False Then
                s = s & mDataBlock
            End If

            Return s
        End Get
    End Property

#End Region

#Region " Lunghezza stringa o array "

    Public Property Length() As Integer Implements IVariable.Length
        Get
            Return mLength

        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 1 through 254, so 0 becomes 1 and 300 becomes 254, then the value is
            ' rebuilt at the new size.
            If Value < 1 Then Value = 1
            If Value > MaxStringLenght Then Value = MaxStringLenght

            mLength = Value
            valoreIniziale()
        End Set
    End Property

    ''' <summary>
    ''' Restituice la lunghezza degli array se compatibile
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LengthToString() As String
        Get
            ' Shows the length only for strings and arrays, where it means characters or elements;
            ' other types show nothing.
            Select Case mTipoDati
                Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_DINT, ProtocolDataType.TYPE_ARRAY_DWORD, _
                     ProtocolDataType.TYPE_ARRAY_INT, ProtocolDataType.TYPE_ARRAY_REAL, ProtocolDataType.TYPE_ARRAY_USINT, _
                     ProtocolDataType.TYPE_ARRAY_UINT, ProtocolDataType.TYPE_ARRAY_UINT, ProtocolDataType.TYPE_ARRAY_DINT, _
                     ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_STRING, ProtocolDataType.TYPE_WSTRING, _
                     ProtocolDataType.TYPE_ARRAY_LINT, ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_LREAL, ProtocolDataType.TYPE_ARRAY_SINT, _
                     ProtocolDataType.TYPE_ARRAY_ULINT, ProtocolDataType.TYPE_ARRAY_UDINT
                    Return mLength.ToString
                Case Else
                    Return String.Empty
            End Select

        End Get
    End Property
#End Region

#Region " Dinamica "

    Public Property Dynamic() As Boolean Implements IVariable.Dynamic
        Get
            Return mDynamic
        End Get
        Set(ByVal Value As Boolean)
            mDynamic = Value
        End Set
    End Property
#End Region

#Region " Parent "
    Public ReadOnly Property Connessione() As Connessione
        Get
            Return mParent

        End Get
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property Parent As Object
        Get
            Return mParent
        End Get
        Set(ByVal Value As Object)
            ' Only Nothing or a Connessione is accepted; any other object throws, so mParent is
            ' always one or the other.
            If Value Is Nothing Then
                mParent = Nothing
            ElseIf TypeOf Value Is Connessione Then
                mParent = CType(Value, Connessione)
            Else
                Throw New Exception("Bad parent Object type")
            End If
        End Set
    End Property
#End Region

#Region " Lunghezza bytes di acquisizione "

    Public ReadOnly Property NumeroBytes() As UInt16
        Get
            ' Gives the bytes to read: STRING is Length + 2, so 10 gives 12; WSTRING is Length × 2
            ' + 4, so 10 gives 24.
            Select Case mTipoDati
                Case ProtocolDataType.TYPE_STRING
                    Return CType(mLength + 2, UInt16)

                Case ProtocolDataType.TYPE_WSTRING
                    Return CType(mLength * 2 + 4, UInt16)

                Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_DINT, ProtocolDataType.TYPE_ARRAY_DWORD, _
                     ProtocolDataType.TYPE_ARRAY_INT, ProtocolDataType.TYPE_ARRAY_REAL, ProtocolDataType.TYPE_ARRAY_UDINT, _
                     ProtocolDataType.TYPE_ARRAY_UINT, ProtocolDataType.TYPE_ARRAY_USINT, _
                     ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_DINT, _
                     ProtocolDataType.TYPE_ARRAY_LINT, ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_LREAL, ProtocolDataType.TYPE_ARRAY_SINT, _
                     ProtocolDataType.TYPE_ARRAY_ULINT, ProtocolDataType.TYPE_ARRAY_UDINT
                    ' Arrays take Length times the element size from the configured datatype list;
                    ' the narrowing to UInt16 throws if the product exceeds 65535.
                    Return CType(mLength * LandadorApplication.Config.Definition.ElencoTipoDati.FindByID(mTipoDati).NumElem, UInt16)

                Case Else
                    ' Any other type reads the configured size of one element.
                    Return CType(LandadorApplication.Config.Definition.ElencoTipoDati.FindByID(mTipoDati).NumElem, UInt16)

            End Select

        End Get
    End Property
#End Region

#Region " Osservatore "

    ''' <summary>
    ''' Set externally when the variable is registered; the Status setter treats a value above 0 as
    ''' registered.
    ''' </summary>
    Friend Property Handle() As Integer
        Get
            Return mHandle

        End Get
        Set(ByVal Value As Integer)
            mHandle = Value
        End Set
    End Property

#End Region

#Region " Key "

    ''' <summary>
    ''' Fixed-width key: data blocks combine a three-digit area, five-digit DB, five-digit address
    ''' and the bit; other areas use only area and address, so variables that differ only in bit
    ''' share a key there.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            If Me.mTipo = ProtocolArea.DataBlock Then
                Return (mTipo.ToString("000")) & (Me.mDataBlock.ToString("00000")) & (mIndirizzo.ToString("00000")) & CStr(Me.mBit)
            Else
                Return (mTipo.ToString("000")) & (mIndirizzo.ToString("00000"))
            End If

        End Get
    End Property


#End Region

#Region " Last Read "

    Public ReadOnly Property MsTrascorsi() As Integer
        Get
            ' With no recorded read, mLastReadTime is DateTime.MinValue, the elapsed span is huge,
            ' and the result is the cap.
            Dim elapsed As TimeSpan = Date.Now.Subtract(mLastReadTime)
            ' A read time in the future, for example after the clock was set back, is reset so the
            ' variable counts as overdue.
            If elapsed.Ticks < 0 Then
                mLastReadTime = Nothing
                elapsed = Date.Now.Subtract(mLastReadTime)
            End If
            ' Capped at one hour, 3,600,000 ms, which also keeps the conversion to Integer from
            ' overflowing.
            If elapsed.Ticks > TimeSpan.TicksPerHour Then
                Return 3600000
            Else
                Return CInt(elapsed.Ticks \ TimeSpan.TicksPerMillisecond)
            End If
        End Get
    End Property

    Public ReadOnly Property LastReadTime() As DateTime
        Get
            Return mLastReadTime
        End Get
    End Property

    Public ReadOnly Property LastReadTimeToString() As String
        Get
            ' An unset read time shows as question marks instead of a year-1 date.
            If Me.mLastReadTime = Nothing Then
                Return "????????"
            Else
                Return mLastReadTime.ToString(LandadorApplication.Progetto.OpzioniProgetto.DateTimeFormat.DateTimeMs)
            End If
        End Get
    End Property
#End Region

#Region " Index "

    Public ReadOnly Property Index() As Integer
        Get
            If mParent Is Nothing Then
                Return -1
            Else
                ' Position in the parent's variable list, or −1 without a parent or when this
                ' instance is not in that list.
                Return mParent.Variabili.IndexOf(Me)
            End If
        End Get
    End Property
#End Region

#Region " Is Writable "

    'indica se l'elemento e' scrivibile
    Public ReadOnly Property IsWritable() As Boolean Implements IVariable.IsWritable
        Get
            ' Only the Input area is read-only; every other area, counters and timers included,
            ' counts as writable.
            Return Tipo <> ProtocolArea.Input
        End Get
    End Property
#End Region

#Region " Is Bit "

    Public ReadOnly Property IsBit() As Boolean
        Get
            If mParent Is Nothing Then
                Return False
            Else
                ' Looked up in the configuration by datatype, area and the parent's CPU type;
                ' without a parent it returns False.
                Return LandadorApplication.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(mTipoDati, mTipo, CInt(mParent.CpuType)).Bit
            End If
        End Get
    End Property
#End Region

#Region "Valore Iniziale"

    ''' <summary>
    ''' Sets mValore to the typed zero or default of the current datatype so reads and
    ''' ValoreToString have a value of the right .NET type before the first read. Arrays are sized
    ''' to the current Length, so setting the type and then the length rebuilds it twice.
    ''' </summary>
    Private Sub valoreIniziale()

        ' inizializza con il valore giusto
        Dim tipo As Type = System.Type.GetType(LandadorApplication.Config.Definition.ElencoTipoDati.FindByID(mTipoDati).TipoWin32)
        Dim defaultValue As Object

        Select Case mTipoDati

            ' TIME and LTIME defaults follow the same project option as ByteToValore, a zero count
            ' or the text for zero.
            Case ProtocolDataType.TYPE_TIME
                If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                    defaultValue = 0
                Else
                    defaultValue = DriverProtocollo.TIME_To_String(CInt(0))
                End If

            Case ProtocolDataType.TYPE_LTIME
                If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                    defaultValue = CLng(0)
                Else
                    defaultValue = DriverProtocollo.LTIME_To_String(CLng(0))
                End If

            Case ProtocolDataType.TYPE_DATE_AND_TIME
                ' DATE_AND_TIME starts at the current time, unlike DATE and DTL, which start at
                ' fixed dates.
                defaultValue = Now

            Case ProtocolDataType.TYPE_DATE
                defaultValue = New DateTime(1990, 1, 1)

            Case ProtocolDataType.TYPE_DTL
                defaultValue = New DateTime(2000, 1, 1)

            Case ProtocolDataType.TYPE_S5TIME, ProtocolDataType.TYPE_BCD
                defaultValue = CInt(0)

            Case ProtocolDataType.TYPE_CHAR, ProtocolDataType.TYPE_WCHAR
                defaultValue = CType(" ", Char)

            Case ProtocolDataType.TYPE_STRING, ProtocolDataType.TYPE_WSTRING
                ' Strings start as a single space, not empty.
                defaultValue = " "

            Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_USINT
                Dim arr(0 To mLength - 1) As Byte
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_SINT
                Dim arr(0 To mLength - 1) As SByte
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_INT
                Dim arr(0 To mLength - 1) As Int16
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_UINT
                Dim arr(0 To mLength - 1) As UInt16
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_DINT
                Dim arr(0 To mLength - 1) As Int32
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_UDINT
                Dim arr(0 To mLength - 1) As UInt32
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_LINT
                Dim arr(0 To mLength - 1) As Int64
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_ULINT
                Dim arr(0 To mLength - 1) As UInt64
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_REAL
                Dim arr(0 To mLength - 1) As Single
                defaultValue = arr

            Case ProtocolDataType.TYPE_ARRAY_LREAL
                Dim arr(0 To mLength - 1) As Double
                defaultValue = arr

            Case ProtocolDataType.TYPE_BOOL
                defaultValue = CBool(False)

            Case ProtocolDataType.TYPE_BYTE, ProtocolDataType.TYPE_USINT
                defaultValue = CByte(0)

            Case ProtocolDataType.TYPE_SINT
                defaultValue = CSByte(0)

            Case ProtocolDataType.TYPE_INT
                defaultValue = CShort(0)

            Case ProtocolDataType.TYPE_WORD, ProtocolDataType.TYPE_UINT
                defaultValue = Convert.ToUInt16(0)

            Case ProtocolDataType.TYPE_DINT, ProtocolDataType.TYPE_TIME_OF_DAY
                defaultValue = CInt(0)

            Case ProtocolDataType.TYPE_DWORD, ProtocolDataType.TYPE_UDINT
                defaultValue = CUInt(0)

            Case ProtocolDataType.TYPE_LINT, ProtocolDataType.TYPE_LTIME_OF_DAY, ProtocolDataType.TYPE_DATE_AND_LTIME
                defaultValue = CLng(0)

            Case ProtocolDataType.TYPE_LWORD, ProtocolDataType.TYPE_ULINT
                defaultValue = CULng(0)

            Case ProtocolDataType.TYPE_REAL
                defaultValue = CSng(0)

            Case ProtocolDataType.TYPE_LREAL
                defaultValue = CDbl(0)

            Case Else
                ' Unknown types default to an empty string.
                defaultValue = String.Empty

        End Select

        ' The default is passed through scaling like a read value, so a scaled variable starts at
        ' the scaled form of zero.
        mValore = mScaling.GetScaledValue((defaultValue))

    End Sub
#End Region

#Region " ToString "

    ' se tutto a posto ritorna: NomeOsservatore.NomeVariabile
    ' altrimenti ritorna: NomeVariabile
    Public Shadows Function ToString() As [String]
        ' Gives "ConnectionName.VariableName" with a parent, the bare name without one, and a
        ' resource text when both are empty; being Shadows, it runs only through a Variabile
        ' reference, not through Object.
        Dim tmp As String = mName
        ' se non ha un parent esce cosi'
        If Not mParent Is Nothing Then
            tmp = mParent.Name + "." + tmp
        End If

        If String.IsNullOrEmpty(tmp) Then
            tmp = Risorse.TestiComuni.Variabile
        End If

        Return tmp
    End Function

#End Region

#Region " Numero punti accodati "

    Friend Function Points() As Integer
        ' Dynamic variables count as 0 points; otherwise arrays count one point per element, so an
        ' array of Length 10 counts 10, and every other type counts 1.
        If mDynamic Then Return 0

        Select Case mTipoDati

            Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_DINT, ProtocolDataType.TYPE_ARRAY_DWORD, _
                 ProtocolDataType.TYPE_ARRAY_INT, ProtocolDataType.TYPE_ARRAY_REAL, ProtocolDataType.TYPE_ARRAY_UDINT, _
                 ProtocolDataType.TYPE_ARRAY_UINT, ProtocolDataType.TYPE_ARRAY_USINT, _
                 ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_DINT, _
                  ProtocolDataType.TYPE_ARRAY_LINT, ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_LREAL, ProtocolDataType.TYPE_ARRAY_SINT, _
                     ProtocolDataType.TYPE_ARRAY_ULINT, ProtocolDataType.TYPE_ARRAY_UDINT
                Return mLength

            Case Else
                Return 1

        End Select

    End Function
#End Region

#Region " Parse area "
    Protected Function strTipo(ByVal tipo As Integer) As String
        Try
            ' Any failure in the area lookup, such as an unknown ID, yields the fixed text "Type
            ' Error".
            Return LandadorApplication.Config.Definition.ElencoArea.FindByID(tipo).Nome

        Catch ex As Exception
            Return "Type Error"

        End Try

    End Function
#End Region

#Region "Tipo dati in stringa per mostrare nella griglia"
    Public ReadOnly Property TipoDatiToString() As String Implements IVariable.TipoDatiToString
        Get
            ' Shows the configured datatype name, used for grid display; an ID missing from the
            ' configuration fails here.
            Return LandadorApplication.Config.Definition.ElencoTipoDati.FindByID(Me.TipoDati).Nome
        End Get
    End Property

#End Region

    Public ReadOnly Property IsTimerOrCounter As Boolean
        Get
            ' True for the Counter and Timer areas, the same two areas that NotazioneSiemens shows
            ' without datatype text.
            Return mTipo = ProtocolArea.Counter OrElse mTipo = ProtocolArea.Timer
        End Get

    End Property

End Class
End Namespace
