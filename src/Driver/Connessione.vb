' Drives one TCP connection to an S7-family PLC: Connetti stacks TPKT, IsoTP and S7Protocol over a
' TCP channel, and their callbacks carry control back here. After the connection handshakes, each
' reply starts the next poll. A poll sends a pending write or else a due read, grouping
' neighbouring reads into one request and decoding the reply into typed values. Timers pace
' requests, retry idle passes, reconnect after WatchTime and clear variable errors. Failures
' alternate between a primary and an optional secondary host, and request and error counters feed
' internal variables published as OPC tags.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text
Imports System.ComponentModel
Imports Landador.DriverIO
Imports Landador.Extensions


Namespace Driver
    ''' <summary>
    ''' IParentObject lets the internal "Property.*" variables route their writes back here through
    ''' WriteVarInternal and identify their owner through ItemID, which is the connection name.
    ''' </summary>
    Public Class Connessione
        Inherits ConnessioneBase
        Implements IParentObject

#Region " Campi "
        ''' <summary>
        ''' Configuration bounds. Inside this class only RackMax, SlotMax and MaxByteDataMax are
        ''' enforced by setters; DelayMax also serves as the default for the timeout and the refresh
        ''' time (1000 ms).
        ''' </summary>
        Public Const PortaRemotaMin As Integer = 1
        Public Const PortaRemotaMax As Integer = 65535
        Public Const WatchTimeMin As Integer = 1
        Public Const WatchTimeMax As Integer = 600
        Public Const DelayMin As Integer = 0
        Public Const DelayMax As Integer = 1000
        Public Const TimeoutMin As Integer = 0
        Public Const TimeoutMax As Integer = 32000
        Public Const MaxByteDataMin As Integer = 2
        Public Const MaxByteDataMax As Integer = 212
        Public Const RackMin As Integer = 0
        Public Const RackMax As Integer = 7
        Public Const SlotMin As Integer = 0
        Public Const SlotMax As Integer = 31
        ''' <summary>
        ''' Same text as the prefix of the internal variable names built in the constructor, such as
        ''' "Property.Refresh".
        ''' </summary>
        Public Const PROP As String = "Property"

        ''' <summary>
        ''' Interval of tmrPolling in ms; once initPolling makes that timer one-shot, a pass that
        ''' sent nothing is retried about 5 ms later.
        ''' </summary>
        Private Const MsTimerPolling As Double = 5.0


        'le risorse
        Friend Const MsDay = 86400000        'millisecondi in 1 giorno
        ''' <summary>
        ''' With MsDay, these are the upper bounds for decoded TIME_OF_DAY (milliseconds) and
        ''' LTIME_OF_DAY (nanoseconds) values. Valid values run from 0 to the day length minus one,
        ''' so 86399999 ms is accepted and 86400000 ms raises an out-of-range error.
        ''' </summary>
        Friend Const NsDay = 86400000000000  'nanosecondi in 1 giorno

        ''' <summary>
        ''' Owning collection; not serialized because its property is XmlIgnore.
        ''' </summary>
        Private mParent As Connessioni = Nothing

        Private mName As String                 '  nome della connessione
        Private mEnabled As Boolean = True      '  determina se la connessione è abilitata
        ''' <summary>
        ''' Seconds; multiplied by 1000 for the tmrErrore wait before a reconnect and for the
        ''' interval of mTmrPresenzaVar, so 30 gives 30000 ms.
        ''' </summary>
        Private mWatchTime As Integer = 30      '  Intervallo di attesa in caso di connessione non riuscita.
        ''' <summary>
        ''' Zero makes every reply handler call polling directly instead of starting tmrDelay.
        ''' </summary>
        Private mDelay As Integer               '  è il tempo di attesa in ms dopo che una richiesta è stata elaborata e prima della successiva.
        Private mDescription As String          '  descrizione
        ''' <summary>
        ''' In ms, defaulting to DelayMax (1000); passed to the channel's SetTimeout on connect, in
        ''' initPolling and before every request.
        ''' </summary>
        Private mTimeout As Integer = DelayMax  '  è il tempo di attesa in ms da quando si effettua una richiesta prima di dichiarare la connessione persa.
        ''' <summary>
        ''' Largest byte span one grouped read may cover; updateVarList passes it to numeroElementi.
        ''' </summary>
        Private mMaxByteData As Integer = MaxByteDataMax
        Private mHostRemoto As String = "Server"
        Private mPortaRemota As Integer = 102
        ''' <summary>
        ''' Both TSAP fields go through their property getters' CpuType rules, except for Logo where
        ''' the configured value is kept.
        ''' </summary>
        Private mLocalTSAP As UShort = 2
        Private mRemoteTSAP As UShort = 2
        Private mRack As Byte = 0
        ''' <summary>
        ''' With rack 0 this default gives the remote TSAP high byte 0x02 (see RemoteTSAP).
        ''' </summary>
        Private mSlot As Byte = 2

        'ip di ridondanza
        Private mHostRemoto2 As String = String.Empty
        ''' <summary>
        ''' Secondary-host settings. They are used only when mHostRemoto2 is not blank, and
        ''' mSecondIp decides which set the *Corrente properties return.
        ''' </summary>
        Private mPortaRemota2 As Integer = 102
        Private mLocalTSAP2 As UShort = 2
        Private mRemoteTSAP2 As UShort = 2
        Private mRack2 As Byte = 0
        Private mSlot2 As Byte = 2

        Private mRefreshTime As Integer = DelayMax   'in ms
        Private mEnableRefreshTime As Boolean ' 2012.10.03

        ''' <summary>
        ''' Chooses the TSAP byte rules and, through IsS7200Type, the PLC type used by
        ''' CheckVariables.
        ''' </summary>
        Private mCpuType As CpuTypes = CpuTypes.S7_300_400

        ''' <summary>
        ''' The configured variables, created with Me as owner; the sorted snapshot below is taken
        ''' from it.
        ''' </summary>
        Private ReadOnly mVariabili As New Variabili(Me)
        ''' <summary>
        ''' Snapshot of mVariabili sorted by key. Polling indexes into it, and pollingDispositivo
        ''' rebuilds it whenever its count differs from mVariabili.
        ''' </summary>
        Private ReadOnly mVariabiliOrdinate As New List(Of Variabile)

        ''' <summary>
        ''' Holds the five internal variables below; AddTags and RemoveTags publish them with Good
        ''' quality regardless of connection state.
        ''' </summary>
        Private ReadOnly mVariabiliInterne As New List(Of VarInternal)

        Private ReadOnly mVariableRefresh As VarInternal
        Private ReadOnly mVariableReadRequests As VarInternal
        Private ReadOnly mVariableReadErrors As VarInternal
        Private ReadOnly mVariableWriteRequests As VarInternal
        Private ReadOnly mVariableWriteErrors As VarInternal

        ''' <summary>
        ''' Request and error counters. Setting them through the Counter* properties also copies the
        ''' value into the matching internal variable.
        ''' </summary>
        Private mCounterReadRequests As UInteger
        Private mCounterReadErrors As UInteger
        Private mCounterWriteRequests As UInteger
        Private mCounterWriteErrors As UInteger

        ''' <summary>
        ''' Changed only through the Status setter, which propagates the state to the variables and
        ''' to the presence timer.
        ''' </summary>
        Private mStato As StatoEnum
        ''' <summary>
        ''' Recreated by each non-simulated Connetti and set to Nothing by Disconnetti; cast to
        ''' ChannelTCP to check SocketConnected.
        ''' </summary>
        Private mChannelPh As ChannelPh


#End Region

#Region " Variabili "
        '  TPKT
        '  ISO_TP
        '  S7_Protocollo
        Private mTPKT As TPKT     '  oggetto gestione del livello 4
        Private mIsoTP As IsoTP     '  oggetto gestione del livello 5
        Private mS7Protocol As S7Protocol    '  oggetto per la connessione e il polling
        ''' <summary>
        ''' initPolling sets AutoReset False, so each Start gives a single Elapsed;
        ''' pollingDispositivo returning True restarts it.
        ''' </summary>
        Private WithEvents tmrPolling As System.Timers.Timer = New System.Timers.Timer(MsTimerPolling)   ' timer che definisce il tempo che passa tra una reqnore quella successiva.
        ''' <summary>
        ''' Interval is set to WatchTime * 1000 in disconnectError; its Elapsed stops it and calls
        ''' Connetti.
        ''' </summary>
        Private WithEvents tmrErrore As System.Timers.Timer = New System.Timers.Timer     '  timer che definisce i tempi di attesa in caso di errore o disconnessione.
        ''' <summary>
        ''' Replaced with a new instance by every initTimers; one-shot with interval mDelay after
        ''' initPolling.
        ''' </summary>
        Private WithEvents tmrDelay As System.Timers.Timer = New System.Timers.Timer       '  timer che definisce i delay
        ''' <summary>
        ''' AutoReset True; while connected it fires every WatchTime seconds and turns variables in
        ''' Errore back to Indefinito.
        ''' </summary>
        Private WithEvents mTmrPresenzaVar As New System.Timers.Timer   ' serve per verificare le variabili non aggiornate
        ''' <summary>
        ''' Index in mVariabiliOrdinate where the next search for work starts; reply handlers move
        ''' it past the batch just handled.
        ''' </summary>
        Private mVariabileCorrente As Integer
        ''' <summary>
        ''' Variables of the request in flight. Element 0 is the one that started it, and a write
        ''' batch holds only that one.
        ''' </summary>
        Private ReadOnly mCurrentVars As New List(Of Variabile)         '  Varibili nel pacchetto
        ''' <summary>
        ''' Size of the batch. Reply handlers add mNumVariabili - 1 and then one more, so a batch of
        ''' 3 starting at index 4 leaves the index at 7.
        ''' </summary>
        Private mNumVariabili As Integer 'numero di variadile del pacchetto
        ''' <summary>
        ''' Length passed to ReadBytes: bytes for most areas, elements for timers and counters.
        ''' </summary>
        Private mNumElem As UInt16       '  numero di elementi da leggere

        ''' <summary>
        ''' Set by every Connetti call. In simulation no channel is opened, and Disconnetti leaves
        ''' the timers alone.
        ''' </summary>
        Private mIsSimulation As Boolean = False

        Private mFileS7Val As String = String.Empty

        ''' <summary>
        ''' Time of the last decoded value that differed from the stored one, reset on connect;
        ''' isNoVarsUpdateAndRedundancy compares it with Now.
        ''' </summary>
        Private mLastValueChange As DateTime

        ''' <summary>
        ''' True once disconnectError has jumped straight to the other host. It is cleared when TCP
        ''' connects or when the fallback wait is chosen, so the next failure waits WatchTime
        ''' instead of switching again.
        ''' </summary>
        Private mSecondoIpProvato As Boolean
        ''' <summary>
        ''' Counts redundant switches made without a full licence; nothing in this class resets it.
        ''' </summary>
        Private mTentativiRidondanza As Integer = 0
        ''' <summary>
        ''' Toggled by every disconnectError; when true and a second host is configured, the
        ''' *Corrente properties return the secondary settings.
        ''' </summary>
        Private mSecondIp As Boolean
#End Region

        ''' <summary>
        ''' Both accessors read the shared application object from modMain on every call.
        ''' </summary>
        Private ReadOnly Property LandadorApplication As Landador.LandadorApplication
            Get
                Return modMain.LandadorApplication
            End Get
        End Property

        Private ReadOnly Property Logger As Landador.McLog.Log
            Get
                Return modMain.LandadorApplication.Logger
            End Get
        End Property

        ''' <summary>
        ''' The internal variables are readonly, so they are created here; mVariabili is already
        ''' initialised by its field declaration before this body runs.
        ''' </summary>
        Public Sub New()
            mVariableRefresh = New VarInternal("Property.Refresh", String.Empty, True, False, Me)
            mVariableReadRequests = New VarInternal("Property.ReadRequests", String.Empty, False, 0UI, Me)
            mVariableReadErrors = New VarInternal("Property.ReadErrors", String.Empty, False, 0UI, Me)
            mVariableWriteRequests = New VarInternal("Property.WriteRequests", String.Empty, False, 0UI, Me)
            mVariableWriteErrors = New VarInternal("Property.WriteErrors", String.Empty, False, 0UI, Me)
            mVariabiliInterne.Add(mVariableRefresh)
            mVariabiliInterne.Add(mVariableReadRequests)
            mVariabiliInterne.Add(mVariableReadErrors)
            mVariabiliInterne.Add(mVariableWriteRequests)
            mVariabiliInterne.Add(mVariableWriteErrors)
            mTmrPresenzaVar.AutoReset = True
            ' Goes through the setter, so all variables (none yet) are marked Disconnesso and the
            ' presence timer is stopped.
            Status = StatoEnum.Disconnesso
        End Sub

#Region " Eventi "
        Public Event VarChanged As VarChangedHandler
        ''' <summary>
        ''' Without a Target, the event is raised synchronously on the calling thread. With one, it
        ''' is posted with BeginInvoke to the Target's thread, and only when VarChangedEvent, the
        ''' event's backing delegate, has handlers.
        ''' </summary>
        Friend Sub OnVarChanged(ByVal [var] As Variabile)
            Dim EventArg As New VarChangedEventArgs([var])
            If mTarget Is Nothing Then
                RaiseEvent VarChanged(Me, EventArg)
            ElseIf VarChangedEvent IsNot Nothing Then
                mTarget.BeginInvoke(VarChangedEvent, New Object() {Me, EventArg})
            End If
        End Sub
#End Region

#Region "EventArgs"

        ''' <summary>
        ''' Carries the variable whose value changed to VarChanged handlers.
        ''' </summary>
        Public Class VarChangedEventArgs
            Inherits EventArgs
            Private ReadOnly mVar As Variabile
            Public Sub New(ByVal [var] As Variabile)
                mVar = [var]
            End Sub
            Public ReadOnly Property Variable() As Variabile
                Get
                    Return mVar
                End Get
            End Property
        End Class

        Public Delegate Sub VarChangedHandler(ByVal sender As Object, ByVal e As VarChangedEventArgs)

#End Region

#Region " Proprietà "

        Public ReadOnly Property ItemID As String Implements IParentObject.ItemID
            Get
                Return mName
            End Get
        End Property

        ''' <summary>
        ''' When the connection is already in the project, its OPC tags are removed before the
        ''' rename and added again after it. A connection not yet in the project just stores the new
        ''' name.
        ''' </summary>
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                If LandadorApplication.Progetto.Connessioni.Contains(Me) Then
                    RemoveTags()
                    mName = value
                    AddTags()
                Else
                    mName = value

                End If
            End Set
        End Property

        ''' <summary>
        ''' While the driver is running, setting the value connects (with the last simulation flag)
        ''' or disconnects at once. Otherwise it only takes effect at the next Connetti, which does
        ''' nothing when the connection is disabled.
        ''' </summary>
        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                If LandadorApplication.DriverAvviato Then

                    If mEnabled Then
                        Me.Connetti(mIsSimulation)
                    Else
                        Me.Disconnetti()
                    End If
                End If
            End Set
        End Property

        Public Property WatchTime As Integer
            Get
                Return mWatchTime
            End Get
            Set(ByVal value As Integer)
                mWatchTime = value
            End Set
        End Property

        Public Property Delay As Integer
            Get
                Return mDelay
            End Get
            Set(ByVal value As Integer)
                mDelay = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Property HostRemoto As String
            Get
                Return mHostRemoto
            End Get
            Set(ByVal value As String)
                mHostRemoto = value
            End Set
        End Property


        Public Property PortaRemota As Integer
            Get
                Return mPortaRemota
            End Get
            Set(ByVal value As Integer)
                mPortaRemota = value
            End Set
        End Property

        ''' <summary>
        ''' Byte cannot be negative, so only the upper clamp acts: 40 becomes 31. Keeping the slot
        ''' at most 31 lets it fit the low five bits of the remote TSAP high byte.
        ''' </summary>
        Public Property Slot As Byte
            Get
                Return mSlot
            End Get
            Set(ByVal value As Byte)
                If value < 0 Then value = 0
                If value > SlotMax Then value = SlotMax
                mSlot = value
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 7: with slot at most 31, rack * 32 + slot stays within a byte (7 * 32 + 31 =
        ''' 255).
        ''' </summary>
        Public Property Rack As Byte
            Get
                Return mRack
            End Get
            Set(ByVal value As Byte)
                If value < 0 Then value = 0
                If value > RackMax Then value = RackMax
                mRack = value
            End Set
        End Property

        ''' <summary>
        ''' Passes the field to SetLoByte/SetHiByte before returning. S7_200 gets 0x4D low and 0x57
        ''' high, and any other type except Logo gets 0x02 low and 0x00 high. For Logo the
        ''' configured value is returned as set.
        ''' </summary>
        Public Property LocalTSAP As UShort
            Get
                If CpuType = CpuTypes.S7_200 Then
                    mLocalTSAP.SetLoByte(&H4D)
                    mLocalTSAP.SetHiByte(&H57)
                ElseIf CpuType <> CpuTypes.Logo Then
                    mLocalTSAP.SetLoByte(&H2)
                    mLocalTSAP.SetHiByte(&H0)
                End If
                Return mLocalTSAP
            End Get
            Set(ByVal value As UShort)
                mLocalTSAP = value
            End Set
        End Property

        ''' <summary>
        ''' For types other than S7_200 and Logo, the high byte is rack * 2 * 16 + slot, that is
        ''' rack * 32 + slot. Rack 0, slot 2 gives 0x02 and a TSAP of 0x0202; rack 1, slot 3 gives
        ''' 0x23 and 0x2302. S7_200 uses the same fixed bytes as LocalTSAP, and Logo keeps the
        ''' configured value.
        ''' </summary>
        Public Property RemoteTSAP As UShort
            Get
                If CpuType = CpuTypes.S7_200 Then
                    mRemoteTSAP.SetLoByte(&H4D)
                    mRemoteTSAP.SetHiByte(&H57)
                ElseIf CpuType <> CpuTypes.Logo Then
                    mRemoteTSAP.SetLoByte(&H2)
                    mRemoteTSAP.SetHiByte(mRack * 2 * 16 + mSlot)
                End If
                Return mRemoteTSAP
            End Get
            Set(ByVal value As UShort)
                mRemoteTSAP = value
            End Set
        End Property


        ''' <summary>
        ''' The *2 properties mirror the primary ones for the redundant host, with the same clamps
        ''' and TSAP rules applied to mRack2 and mSlot2.
        ''' </summary>
        Public Property HostRemoto2 As String
            Get
                Return mHostRemoto2
            End Get
            Set(ByVal value As String)
                mHostRemoto2 = value
            End Set
        End Property

        Public Property PortaRemota2 As Integer
            Get
                Return mPortaRemota2
            End Get
            Set(ByVal value As Integer)
                mPortaRemota2 = value
            End Set
        End Property

        Public Property Slot2 As Byte
            Get
                Return mSlot2
            End Get
            Set(ByVal value As Byte)
                If value < 0 Then value = 0
                If value > SlotMax Then value = SlotMax
                mSlot2 = value
            End Set
        End Property

        Public Property Rack2 As Byte
            Get
                Return mRack2
            End Get
            Set(ByVal value As Byte)
                If value < 0 Then value = 0
                If value > RackMax Then value = RackMax
                mRack2 = value
            End Set
        End Property

        ''' <summary>
        ''' Same byte rules as LocalTSAP, applied to mLocalTSAP2.
        ''' </summary>
        Public Property LocalTSAP2 As UShort
            Get
                If CpuType = CpuTypes.S7_200 Then
                    mLocalTSAP2.SetLoByte(&H4D)
                    mLocalTSAP2.SetHiByte(&H57)
                ElseIf CpuType <> CpuTypes.Logo Then
                    mLocalTSAP2.SetLoByte(&H2)
                    mLocalTSAP2.SetHiByte(&H0)
                End If
                Return mLocalTSAP2
            End Get
            Set(ByVal value As UShort)
                mLocalTSAP2 = value
            End Set
        End Property

        ''' <summary>
        ''' Same formula as RemoteTSAP, using mRack2 and mSlot2.
        ''' </summary>
        Public Property RemoteTSAP2 As UShort
            Get
                If CpuType = CpuTypes.S7_200 Then
                    mRemoteTSAP2.SetLoByte(&H4D)
                    mRemoteTSAP2.SetHiByte(&H57)
                ElseIf CpuType <> CpuTypes.Logo Then
                    mRemoteTSAP2.SetLoByte(&H2)
                    mRemoteTSAP2.SetHiByte(mRack2 * 2 * 16 + mSlot2)
                End If
                Return mRemoteTSAP2
            End Get
            Set(ByVal value As UShort)
                mRemoteTSAP2 = value
            End Set
        End Property


        ''' <summary>
        ''' Milliseconds; see mTimeout.
        ''' </summary>
        Public Property Timeout As Integer
            Get
                Return mTimeout
            End Get
            Set(ByVal value As Integer)
                mTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Only the upper bound is enforced: 300 becomes 212.
        ''' </summary>
        Public Overridable Property MaxByteData As Integer
            Get
                Return mMaxByteData
            End Get
            Set(value As Integer)
                If (value > MaxByteDataMax) Then
                    value = MaxByteDataMax
                End If
                mMaxByteData = value
            End Set
        End Property

        Public Property RefreshTime() As Integer
            Get
                Return mRefreshTime
            End Get
            Set(ByVal Value As Integer)
                mRefreshTime = Value
            End Set
        End Property


        ' 2012.10.03 
        Public Property EnableRefreshTime() As Boolean
            Get
                Return mEnableRefreshTime
            End Get
            Set(ByVal Value As Boolean)
                mEnableRefreshTime = Value
            End Set
        End Property


        Public Property CpuType As CpuTypes
            Get
                Return mCpuType
            End Get
            Set(ByVal value As CpuTypes)
                mCpuType = value
            End Set
        End Property

        ''' <summary>
        ''' Logo counts as S7_200 here, which is how CheckVariables looks up supported data types
        ''' for it.
        ''' </summary>
        Public ReadOnly Property IsS7200Type As Boolean
            Get
                Return mCpuType = CpuTypes.S7_200 OrElse mCpuType = CpuTypes.Logo
            End Get
        End Property

        Public ReadOnly Property IsSimulation As Boolean
            Get
                Return mIsSimulation
            End Get
        End Property

        ''' <summary>
        ''' Keeps the path only if the file exists at the moment of assignment; otherwise it becomes
        ''' empty.
        ''' </summary>
        Public Property FileS7Val As String
            Get
                Return mFileS7Val
            End Get
            Set(value As String)
                mFileS7Val = value
                If Not File.Exists(mFileS7Val) Then
                    mFileS7Val = String.Empty
                End If
            End Set
        End Property

#End Region


        ''' <summary>
        ''' Shadows the base member and is not serialized. It is the SynchronizingObject given to
        ''' the timers in initTimers and the thread target for VarChanged and the presence-timer
        ''' handler.
        ''' </summary>
        <XmlIgnore()>
        Public Shadows Property Target As ComponentModel.ISynchronizeInvoke
            Get
                Return mTarget
            End Get
            Set(ByVal value As ComponentModel.ISynchronizeInvoke)
                mTarget = value
            End Set
        End Property

        ''' <summary>
        ''' Disconnesso or Indefinito is copied to every variable, Errore sets them to Indefinito,
        ''' and Connesso leaves their own status. Entering Connesso starts the presence timer only
        ''' if it is not already running, so the frequent Status = Connesso calls after each reply
        ''' do not reset its phase. Any other state stops it. OnStatusChanged fires only on a real
        ''' change.
        ''' </summary>
        <XmlIgnore()>
        Public Property Status As StatoEnum
            Get
                Return mStato
            End Get
            Friend Set(ByVal value As StatoEnum)
                If value = StatoEnum.Disconnesso OrElse value = StatoEnum.Indefinito Then
                    For Each var In Variabili
                        var.Status = value
                    Next
                ElseIf value = StatoEnum.Errore Then
                    For Each var In Variabili
                        var.Status = StatoEnum.Indefinito
                    Next
                End If
                If value = StatoEnum.Connesso Then
                    If Not mTmrPresenzaVar.Enabled Then
                        mTmrPresenzaVar.Interval = Me.mWatchTime * 1000
                        mTmrPresenzaVar.Start()
                    End If
                Else
                    mTmrPresenzaVar.Stop()
                End If
                If value <> mStato Then
                    mStato = value
                    Me.OnStatusChanged()
                End If
            End Set
        End Property

        <XmlIgnore()>
        Public Property Parent As Connessioni
            Get
                Return mParent
            End Get
            Set(value As Connessioni)
                mParent = value
            End Set
        End Property

#Region " Eventi gestori"
        ''' <summary>
        ''' Stops first so the reconnect runs once; Connetti uses the host selected by mSecondIp.
        ''' </summary>
        Private Sub tmrErroreElapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrErrore.Elapsed
            tmrErrore.Stop()
            Me.Connetti()
        End Sub
        ''' <summary>
        ''' End of the pause between requests: starts the next poll.
        ''' </summary>
        Private Sub tmrDelayElapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrDelay.Elapsed
            tmrDelay.Stop()
            Me.polling()
        End Sub
        ''' <summary>
        ''' mTempoInattivita grows by the 5 ms interval on each tick; a poll happens only while
        ''' connected.
        ''' </summary>
        Private Sub tmrPolling_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrPolling.Elapsed
            mTempoInattivita += Me.tmrPolling.Interval '  incremento il tempo di inattività
            If mStato = StatoEnum.Connesso Then
                Me.polling()
            End If
        End Sub

        ''' <summary>
        ''' If Target needs marshalling, the same handler is reposted with BeginInvoke onto its
        ''' thread and this call ends. pollingDispositivo skips variables in Errore, so resetting
        ''' them to Indefinito lets them be read again after at most WatchTime seconds.
        ''' </summary>
        Private Sub mTmrPresenzaVar_Timer(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTmrPresenzaVar.Elapsed
            If mTarget IsNot Nothing Then
                If mTarget.InvokeRequired Then
                    Dim d As New System.Timers.ElapsedEventHandler(AddressOf Me.mTmrPresenzaVar_Timer)
                    mTarget.BeginInvoke(d, New Object() {source, e})
                    Exit Sub
                End If
            End If
            For Each [Var] As Variabile In Variabili
                If [Var].Status = StatoEnum.Errore Then
                    [Var].Status = StatoEnum.Indefinito
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs when TCP connects, so the host pair is now counted as working and the connection is
        ''' marked Connesso. If initPolling accepts the variable list, the ISO connection request
        ''' with 1024-octet TPDUs goes out using the current TSAPs. Polling itself starts in
        ''' S7connectedCallback.
        ''' </summary>
        Private Sub connectedCallback(ByVal sender As Object, ByVal e As EventArgs)
            mSecondoIpProvato = False
            Status = StatoEnum.Connesso
            If initPolling() Then
                mS7Protocol.ConnectionRequest(localTSAPCorrente, remoteTSAPCorrente, TPDUsize.Octets_1024)
            End If
        End Sub

        ''' <summary>
        ''' The S7 layer accepted the connection; the first poll starts the request/reply loop.
        ''' </summary>
        Private Sub S7connectedCallback(ByVal sender As Object, ByVal e As EventArgs)
            polling()

        End Sub
        ''' <summary>
        ''' Shared by the channel and all three protocol layers. Any fatal error is logged with the
        ''' connection name and leads to disconnectError, which decides between switching host and
        ''' waiting.
        ''' </summary>
        Private Sub errorCallback(ByVal sender As Object, ByVal e As MsgEventArgs)
            Logger.WriteError(testoLog(e.Message), True)
            disconnectError()
        End Sub
        ''' <summary>
        ''' Handles a failed request. It first moves the index past the whole batch, with the same
        ''' arithmetic as readBytesHandler, then appends the batch names to the message. Batch
        ''' variables not pending a write are marked Errore, so polling skips them until the
        ''' presence timer clears them. It then logs and counts a write error when the first
        ''' variable was being written, a read error otherwise.
        ''' </summary>
        Private Sub errorVariabili(ByVal msgError As String)
            Dim [Var] As Variabile = mVariabiliOrdinate(mVariabileCorrente)
            mVariabileCorrente += mNumVariabili - 1
            variabileSuccessiva()
            If mCurrentVars.Count Then
                msgError &= " Var: " & mCurrentVars(0).Name
                For jj As Integer = 1 To mCurrentVars.Count - 1
                    msgError &= " - " & mCurrentVars(jj).Name
                Next
                For i As Integer = 0 To mCurrentVars.Count - 1
                    If Not mCurrentVars(i).Scrivi Then
                        mCurrentVars(i).Status = StatoEnum.Errore
                    End If
                Next
                Logger.WriteError(testoLog(msgError), True)
                If mCurrentVars(0).InScrittura Then
                    mCounterWriteErrors += 1
                Else
                    mCounterReadErrors += 1
                End If
            End If

        End Sub

        ''' <summary>
        ''' The PLC answered with an error but the link is still up: marks the batch, keeps Connesso
        ''' and continues after the delay, or at once when mDelay is 0.
        ''' </summary>
        Private Sub errorResponseCallback(ByVal sender As Object, ByVal e As MsgEventArgs)

            If mStato = StatoEnum.Connesso Then
                errorVariabili(e.Message)
                Status = StatoEnum.Connesso
                If mDelay > 0 Then
                    tmrDelay.Start()
                Else
                    polling()
                End If

            End If

        End Sub

        ''' <summary>
        ''' While connected, a timeout with a dead socket forces a full reconnect; with a live
        ''' socket only the request failed, so the batch is marked and polling goes on. A timeout
        ''' before connecting is handled like any fatal error. Exceptions are logged here and not
        ''' passed back to the channel.
        ''' </summary>
        Private Sub timeoutCallback(ByVal sender As Object, ByVal e As EventArgs)
            Try
                If mStato = StatoEnum.Connesso Then
                    If Not CType(mChannelPh, ChannelTCP).SocketConnected Then
                        Disconnetti()
                        Me.Connetti()
                        Exit Sub
                    End If
                    errorVariabili("Timeout")
                    If mDelay > 0 Then
                        tmrDelay.Start()
                    Else
                        polling()
                    End If
                Else
                    Me.disconnectError()
                End If
            Catch ex As Exception
                Logger.WriteException(testoLog(ex.ToString), True)
            End Try
        End Sub

        ''' <summary>
        ''' Logs every frame the channel reports as hex, with its direction.
        ''' </summary>
        Private Sub logCallback(ByVal sender As Object, ByVal e As LogEventArgs)
            Me.dataLog(e.Bytes, e.Send, False)
        End Sub
        ''' <summary>
        ''' The index moves past the batch before decoding, so a decode error in one variable does
        ''' not hold up the rest of the list. Then the status is reasserted and the next poll is
        ''' scheduled.
        ''' </summary>
        Private Sub readBytesHandler(ByVal sender As Object, ByVal e As DataEventArgs)
            If mStato = StatoEnum.Connesso Then
                mVariabileCorrente += mNumVariabili - 1
                variabileSuccessiva()
                bytesToVariables(e.Bytes, mCurrentVars)
                Status = StatoEnum.Connesso
                If mDelay > 0 Then
                    tmrDelay.Start()
                Else
                    polling()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes involve only mCurrentVars(0). UpdateValueAfterWrite copies the written value and
        ''' marks it Connesso without waiting for a read, and RereadAfterWrite asks for a fresh read
        ''' through Refresh. The index is left on the written variable.
        ''' </summary>
        Private Sub writeHandler(ByVal sender As Object, ByVal e As EventArgs)
            If mStato = StatoEnum.Connesso Then

                If LandadorApplication.Progetto.OpzioniProgetto.UpdateValueAfterWrite Then
                    mCurrentVars(0).Value = mCurrentVars(0).ValueToWrite
                    mCurrentVars(0).Status = StatoEnum.Connesso
                End If
                If LandadorApplication.Progetto.OpzioniProgetto.RereadAfterWrite Then
                    mCurrentVars(0).Refresh()
                End If
                Status = StatoEnum.Connesso

                If mDelay > 0 Then
                    tmrDelay.Start()
                Else
                    polling()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Decodes one read reply into the batch. Each variable's slice starts at its address
        ''' offset from the first variable, times 2 for timers and counters, and only active or
        ''' subscribed variables are decoded. An exception stops the loop: the variable being
        ''' decoded is marked Errore and those after it in the batch keep their old values.
        ''' </summary>
        Private Sub bytesToVariables(ByVal bytesValori() As Byte, ByVal lista As List(Of Variabile))
            Dim varCounter As Integer
            Dim count As Integer
            Dim value As Object
            Dim startAdr As Integer = lista(0).Indirizzo
            Dim bytesValue() As Byte
            Dim startIndex As Integer
            Dim varStep As Integer = 1
            ' Timer and counter addresses count elements, and the offset treats each element as
            ' two bytes in the reply.
            If lista(0).IsTimerOrCounter Then
                varStep = 2
            End If
            Try

                For varCounter = 0 To lista.Count - 1
                    If (lista(varCounter).Attivo Or lista(varCounter).Subscribed) Then
                        Dim totByte As Integer = lista(varCounter).NumeroBytes
                        ' Example: in a batch starting at byte 10, a variable at 14 with 4 bytes
                        ' copies reply bytes 4 to 7. A timer at 3 in a batch starting at 1 starts
                        ' at byte (3 - 1) * 2 = 4.
                        startIndex = (lista(varCounter).Indirizzo - startAdr) * varStep
                        ReDim bytesValue(totByte - 1)
                        Array.Copy(bytesValori, startIndex, bytesValue, 0, totByte)
                        ' Reversed so BitConverter, little-endian on usual .NET platforms, reads
                        ' the PLC's big-endian scalars directly; cases that need wire order
                        ' reverse the slice back.
                        Array.Reverse(bytesValue)
                        ' With UpdateValueOnlyOnChange off, every read is stored. With it on, only
                        ' changed values or variables flagged ToUpdate are stored, and the rest
                        ' just get their read time refreshed through SetLastReadTime.
                        Dim sendData As Boolean = Not LandadorApplication.Progetto.OpzioniProgetto.UpdateValueOnlyOnChange OrElse lista(varCounter).ToUpdate
                        Dim changed As Boolean
                        Select Case CType(lista(varCounter).TipoDati, ProtocolDataType)
                            ' Puts the bytes back in wire order and reads each one through
                            ' BCD2Integer. A year below 90 maps to 2000 + year and the rest to
                            ' 1900 + year, so 24 gives 2024 and 95 gives 1995. Any field out of
                            ' range throws, and the outer Catch marks the variable Errore.
                            Case ProtocolDataType.TYPE_DATE_AND_TIME
                                Array.Reverse(bytesValue)
                                Dim year As Integer = DriverCommon.BCD2Integer(bytesValue(0))
                                If year < 90 Then
                                    year += 2000
                                Else
                                    year += 1900
                                End If
                                Dim month = DriverCommon.BCD2Integer(bytesValue(1))
                                If month < 1 OrElse month > 12 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                Dim day = DriverCommon.BCD2Integer(bytesValue(2))
                                If day < 1 OrElse day > 31 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                Dim hour As Integer = DriverCommon.BCD2Integer(bytesValue(3))
                                If hour < 0 OrElse hour > 23 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                Dim minutes As Integer = DriverCommon.BCD2Integer(bytesValue(4))
                                If minutes < 0 OrElse minutes > 59 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                Dim seconds As Integer = DriverCommon.BCD2Integer(bytesValue(5))
                                If seconds < 0 OrElse seconds > 59 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                ' The value from bytes 7 and 6 is divided by 10 with integer
                                ' division: 1234 becomes 123 ms.
                                Dim millsec As Integer = DriverCommon.BCD2Integer(bytesValue(7), bytesValue(6))
                                millsec = millsec \ 10
                                If millsec < 0 OrElse millsec > 999 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If

                                value = New Date(year, month, day, hour, minutes, seconds, millsec)
                                changed = (CDate(value) <> CDate(lista(varCounter).Value))
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = value
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' One-byte slice, so the reversal changed nothing; the bit is picked
                            ' by the variable's Bit number.
                            Case ProtocolDataType.TYPE_BOOL
                                Dim val As Boolean = Landador.Utils.Converter.GetBit(bytesValue(0), lista(varCounter).Bit)
                                changed = (val <> CType(lista(varCounter).Value, Boolean))
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = val
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            Case ProtocolDataType.TYPE_BYTE, ProtocolDataType.TYPE_USINT
                                Dim val As Byte = bytesValue(0)
                                changed = val <> CByte(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = val
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If


                            ' Reinterprets the byte as signed, so 0xFF becomes -1.
                            Case ProtocolDataType.TYPE_SINT
                                Dim val As SByte = bytesValue(0).ToSByte
                                changed = val <> CSByte(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = val
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If


                            ' Reversed back so element 0 is the first byte in the PLC, then
                            ' compared element by element with the stored array, stopping at the
                            ' first difference.
                            Case ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_USINT
                                Array.Reverse(bytesValue)
                                Dim readValue() As Byte = bytesValue
                                Dim actValue() As Byte = CType(lista(varCounter).Value, Byte())
                                changed = False
                                For i As Integer = 0 To bytesValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Same comparison as the byte array, after reinterpreting each byte as
                            ' signed.
                            Case ProtocolDataType.TYPE_ARRAY_SINT
                                Array.Reverse(bytesValue)
                                Dim readValue(bytesValue.Length - 1) As SByte
                                For i As Integer = 0 To bytesValue.Length - 1
                                    readValue(i) = bytesValue(i).ToSByte
                                Next
                                Dim actValue() As SByte = CType(lista(varCounter).Value, SByte())
                                changed = False
                                For i As Integer = 0 To bytesValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' In wire order, byte 1 holds the actual length and the text starts at
                            ' byte 2. A length greater than the configured Length gives an empty
                            ' string. Example: bytes 10, 3, 'A', 'B', 'C' decode to "ABC".
                            Case ProtocolDataType.TYPE_STRING
                                Array.Reverse(bytesValue)
                                count = CInt(bytesValue(1)) 'operating length
                                Dim readValue As String
                                If count <= lista(varCounter).Length Then
                                    readValue = ASCIIEncoding.ASCII.GetString(bytesValue, 2, count)
                                Else
                                    readValue = String.Empty
                                End If
                                changed = readValue <> CStr(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Length comes from bytes 2 and 3, and the text from byte 4 onward:
                            ' count * 2 bytes decoded as UTF-16. A length over the configured
                            ' Length gives an empty string.
                            Case ProtocolDataType.TYPE_WSTRING
                                Array.Reverse(bytesValue)
                                count = Landador.Utils.Converter.Bytes_To_Short(bytesValue(2), bytesValue(3)) 'operating length
                                Dim readValue As String
                                If count <= lista(varCounter).Length Then
                                    readValue = UnicodeEncoding.Unicode.GetString(bytesValue, 4, count * 2)
                                Else
                                    readValue = String.Empty
                                End If
                                changed = readValue <> CStr(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Keeps only the first character of the decoded text.
                            Case ProtocolDataType.TYPE_CHAR
                                Dim readValue As String = ASCIIEncoding.ASCII.GetString(bytesValue)(0)
                                changed = readValue <> CStr(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If
                            ' Same as CHAR, with the two bytes decoded as UTF-16.
                            Case ProtocolDataType.TYPE_WCHAR
                                Dim readValue As String = UnicodeEncoding.Unicode.GetString(bytesValue)(0)
                                changed = readValue <> CStr(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' After the slice reversal, BitConverter reads the value in host
                            ' order.
                            Case ProtocolDataType.TYPE_INT
                                Dim readValue As Int16 = BitConverter.ToInt16(bytesValue, 0)
                                changed = readValue <> CShort(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If
                            ' Slice back in wire order. Each pair is swapped into valByte, so
                            ' bytes 0x01 0x02 give 0x0102 = 258.
                            Case ProtocolDataType.TYPE_ARRAY_INT
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As Int16
                                Dim valByte(1) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    valByte(1) = bytesValue(i * 2)
                                    valByte(0) = bytesValue(i * 2 + 1)
                                    readValue(i) = BitConverter.ToInt16(valByte, 0)
                                Next
                                Dim actValue() As Int16 = CType(lista(varCounter).Value, Int16())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If
                            ' Same reading as INT, unsigned.
                            Case ProtocolDataType.TYPE_WORD, ProtocolDataType.TYPE_UINT
                                Dim readValue As UInt16 = BitConverter.ToUInt16(bytesValue, 0)
                                changed = readValue <> CUShort(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Same pairwise swap as the INT array, unsigned.
                            Case ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_UINT
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As UInt16
                                Dim valByte(1) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    valByte(1) = bytesValue(i * 2)
                                    valByte(0) = bytesValue(i * 2 + 1)
                                    readValue(i) = BitConverter.ToUInt16(valByte, 0)
                                Next
                                Dim actValue() As UInt16 = CType(lista(varCounter).Value, UInt16())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Day count since 1 January 1990: 365 gives 1 January 1991.
                            Case ProtocolDataType.TYPE_DATE
                                Dim readValue As UInt16 = BitConverter.ToUInt16(bytesValue, 0)
                                Dim data As Date = New DateTime(1990, 1, 1).AddDays(readValue)
                                changed = (data <> CDate(lista(varCounter).Value))
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = data
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' 64-bit signed value read after the slice reversal.
                            Case ProtocolDataType.TYPE_LINT
                                Dim readValue As Int64 = BitConverter.ToInt64(bytesValue, 0)
                                changed = readValue <> CLng(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Unsigned 64-bit, read the same way.
                            Case ProtocolDataType.TYPE_LWORD, ProtocolDataType.TYPE_ULINT
                                Dim readValue As UInt64 = BitConverter.ToUInt64(bytesValue, 0)
                                changed = readValue <> CULng(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' 32-bit signed, read the same way.
                            Case ProtocolDataType.TYPE_DINT
                                Dim readValue As Int32 = BitConverter.ToInt32(bytesValue, 0)
                                changed = readValue <> CInt(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Slice back in wire order. Each group of four bytes is reversed into
                            ' valByte, so 00 00 01 00 gives 256.
                            Case ProtocolDataType.TYPE_ARRAY_DINT
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As Int32
                                Dim valByte(3) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    valByte(3) = bytesValue(i * 4)
                                    valByte(2) = bytesValue(i * 4 + 1)
                                    valByte(1) = bytesValue(i * 4 + 2)
                                    valByte(0) = bytesValue(i * 4 + 3)
                                    readValue(i) = BitConverter.ToInt32(valByte, 0)
                                Next
                                Dim actValue() As Int32 = CType(lista(varCounter).Value, Int32())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Eight bytes are copied and reversed per element before conversion.
                            Case ProtocolDataType.TYPE_ARRAY_LINT
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As Int64
                                Dim valByte(7) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    Array.Copy(bytesValue, i * 8, valByte, 0, 8)
                                    Array.Reverse(valByte)
                                    readValue(i) = BitConverter.ToInt64(valByte, 0)
                                Next
                                Dim actValue() As Int64 = CType(lista(varCounter).Value, Int64())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Same eight-byte handling as LINT arrays, unsigned.
                            Case ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_ULINT
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As UInt64
                                Dim valByte(7) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    Array.Copy(bytesValue, i * 8, valByte, 0, 8)
                                    Array.Reverse(valByte)
                                    readValue(i) = BitConverter.ToUInt64(valByte, 0)
                                Next
                                Dim actValue() As UInt64 = CType(lista(varCounter).Value, UInt64())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Milliseconds since midnight, checked against MsDay.
                            Case ProtocolDataType.TYPE_TIME_OF_DAY
                                Dim readValue As Int32 = BitConverter.ToInt32(bytesValue, 0)  '  già in millisecondi
                                If readValue < 0 OrElse readValue > MsDay - 1 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                changed = (readValue <> CInt(lista(varCounter).Value))
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Stored as the raw 64-bit integer, without conversion to a date.
                            Case ProtocolDataType.TYPE_DATE_AND_LTIME
                                Dim readValue As Int64 = BitConverter.ToInt64(bytesValue, 0)
                                changed = readValue <> CLng(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If


                            ' With the whole slice reversed, offsets count from the end. The year
                            ' is in the last two bytes, followed downward by month, day, weekday,
                            ' hour, minute and second, and the nanoseconds are in the first four.
                            Case ProtocolDataType.TYPE_DTL
                                Dim year As UInt16 = BitConverter.ToUInt16(bytesValue, 10)
                                Dim month As Byte = bytesValue(9)
                                Dim day As Byte = bytesValue(8)
                                Dim weekday As Byte = bytesValue(7)
                                Dim hour As Byte = bytesValue(6)
                                Dim minutes As Byte = bytesValue(5)
                                Dim seconds As Byte = bytesValue(4)
                                Dim nsec As UInt32 = BitConverter.ToUInt32(bytesValue, 0)
                                ' Converts nanoseconds to 100 ns ticks: 500000000 ns becomes
                                ' 5000000 ticks, half a second.
                                nsec \= 100
                                Dim data As Date = New DateTime(year, month, day, hour, minutes, seconds)
                                data = data.AddTicks(nsec)

                                changed = (data <> CDate(lista(varCounter).Value))
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = data
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Nanoseconds since midnight, checked against NsDay.
                            Case ProtocolDataType.TYPE_LTIME_OF_DAY
                                Dim readValue As Long = BitConverter.ToInt64(bytesValue, 0)
                                If readValue < 0 OrElse readValue > NsDay - 1 Then
                                    Throw New Exception(Risorse.TestiS7.OutOfRange.FormatWith(CType(lista(varCounter).TipoDati, ProtocolDataType).ToString))
                                End If
                                changed = readValue <> CLng(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If


                            ' TimeFormatIsMS decides the stored type: raw Int32 milliseconds, or
                            ' the text produced by DriverProtocollo.TIME_To_String. The comparison
                            ' uses the matching conversion.
                            Case ProtocolDataType.TYPE_TIME
                                If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                                    Dim readValue As Int32    '  già in millisecondi
                                    readValue = BitConverter.ToInt32(bytesValue, 0)
                                    changed = (readValue <> CInt(lista(varCounter).Value))
                                    If sendData OrElse changed Then
                                        lista(varCounter).Value = readValue
                                        lista(varCounter).Status = StatoEnum.Connesso
                                    Else
                                        lista(varCounter).SetLastReadTime()
                                    End If
                                Else
                                    Dim readValue As String = DriverProtocollo.TIME_To_String(BitConverter.ToInt32(bytesValue, 0))
                                    changed = readValue <> CStr(lista(varCounter).Value)
                                    If sendData OrElse changed Then
                                        lista(varCounter).Value = readValue
                                        lista(varCounter).Status = StatoEnum.Connesso
                                    Else
                                        lista(varCounter).SetLastReadTime()
                                    End If
                                End If
                            ' Same choice for the 64-bit LTIME, with LTIME_To_String for the text
                            ' form.
                            Case ProtocolDataType.TYPE_LTIME
                                If LandadorApplication.Progetto.OpzioniProgetto.TimeFormatIsMS Then
                                    'Modificato 02/04/2014 limite esteso a Long
                                    Dim readValue As Long
                                    readValue = BitConverter.ToInt64(bytesValue, 0)
                                    changed = readValue <> CLng(lista(varCounter).Value)
                                    If sendData OrElse changed Then
                                        lista(varCounter).Value = readValue
                                        lista(varCounter).Status = StatoEnum.Connesso
                                    Else
                                        lista(varCounter).SetLastReadTime()
                                    End If
                                Else
                                    Dim readValue As String = DriverProtocollo.LTIME_To_String(BitConverter.ToInt64(bytesValue, 0))
                                    changed = readValue <> CStr(lista(varCounter).Value)
                                    If sendData OrElse changed Then
                                        lista(varCounter).Value = readValue
                                        lista(varCounter).Status = StatoEnum.Connesso
                                    Else
                                        lista(varCounter).SetLastReadTime()
                                    End If
                                End If
                            ' DriverProtocollo.S5Time_To_Millisecons turns the 16-bit word into
                            ' milliseconds.
                            Case ProtocolDataType.TYPE_S5TIME
                                Dim readValue As Int32 = DriverProtocollo.S5Time_To_Millisecons(BitConverter.ToUInt16(bytesValue, 0))
                                changed = readValue <> CInt(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Both bytes of the reversed slice go to BCD2Integer in that order.
                            Case ProtocolDataType.TYPE_BCD
                                Dim readValue As Int32 = DriverCommon.BCD2Integer(bytesValue(0), bytesValue(1))
                                changed = readValue <> CInt(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' 32-bit unsigned.
                            Case ProtocolDataType.TYPE_DWORD, ProtocolDataType.TYPE_UDINT
                                Dim readValue As UInt32 = BitConverter.ToUInt32(bytesValue, 0)
                                changed = readValue <> CUInt(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Same four-byte swap as DINT arrays, unsigned.
                            Case ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_UDINT
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As UInt32
                                Dim valByte(3) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    valByte(3) = bytesValue(i * 4)
                                    valByte(2) = bytesValue(i * 4 + 1)
                                    valByte(1) = bytesValue(i * 4 + 2)
                                    valByte(0) = bytesValue(i * 4 + 3)
                                    readValue(i) = BitConverter.ToUInt32(valByte, 0)
                                Next
                                Dim actValue() As UInt32 = CType(lista(varCounter).Value, UInt32())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If


                            ' IEEE single, read after the slice reversal.
                            Case ProtocolDataType.TYPE_REAL
                                Dim readValue As Single = BitConverter.ToSingle(bytesValue, 0)
                                changed = readValue <> CSng(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' IEEE double, read the same way.
                            Case ProtocolDataType.TYPE_LREAL
                                Dim readValue As Double = BitConverter.ToDouble(bytesValue, 0)
                                changed = readValue <> CDbl(lista(varCounter).Value)
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Four-byte swap per element, as for DINT arrays.
                            Case ProtocolDataType.TYPE_ARRAY_REAL
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As Single
                                Dim valByte(3) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    valByte(3) = bytesValue(i * 4)
                                    valByte(2) = bytesValue(i * 4 + 1)
                                    valByte(1) = bytesValue(i * 4 + 2)
                                    valByte(0) = bytesValue(i * 4 + 3)
                                    readValue(i) = BitConverter.ToSingle(valByte, 0)
                                Next
                                Dim actValue() As Single = CType(lista(varCounter).Value, Single())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                            ' Eight-byte reversal per element, as for LINT arrays.
                            Case ProtocolDataType.TYPE_ARRAY_LREAL
                                Array.Reverse(bytesValue)
                                Dim readValue(lista(varCounter).Length - 1) As Double
                                Dim valByte(7) As Byte
                                For i As Integer = 0 To readValue.Length - 1
                                    Array.Copy(bytesValue, i * 8, valByte, 0, 8)
                                    Array.Reverse(valByte)
                                    readValue(i) = BitConverter.ToDouble(valByte, 0)
                                Next
                                Dim actValue() As Double = CType(lista(varCounter).Value, Double())
                                changed = False
                                For i As Integer = 0 To readValue.Length - 1
                                    If readValue(i) <> actValue(i) Then
                                        changed = True
                                        Exit For
                                    End If
                                Next
                                If sendData OrElse changed Then
                                    lista(varCounter).Value = readValue
                                    lista(varCounter).Status = StatoEnum.Connesso
                                Else
                                    lista(varCounter).SetLastReadTime()
                                End If

                        End Select
                        ' Set only on a real difference, even when sendData stored the value
                        ' anyway, so isNoVarsUpdateAndRedundancy sees how long the values have
                        ' stood still.
                        If changed Then
                            Me.mLastValueChange = Now
                        End If
                    End If

                Next

            Catch ex As Exception
                ' varCounter still points to the variable that failed, because the For loop
                ' stopped there.
                lista(varCounter).Status = StatoEnum.Errore
                Logger.WriteError(lista(varCounter).Name & ": " & ex.Message, True)
            End Try


        End Sub

        ''' <summary>
        ''' Tears down the link, marks it Errore (variables become Indefinito) and chooses the next
        ''' attempt. With a second host not yet tried, it reconnects at once to the other host;
        ''' otherwise it waits WatchTime seconds on tmrErrore. Trace: the primary fails, mSecondIp
        ''' flips to true and the secondary is tried at once. The secondary fails, mSecondoIpProvato
        ''' is true, so the wait is chosen and mSecondIp flips back to the primary.
        ''' </summary>
        Private Sub disconnectError()
            Me.Disconnetti()
            Me.Status = StatoEnum.Errore
            Dim isRedundancy = StringExtensions.IsNotEmptyOrWhiteSpace(mHostRemoto2) AndAlso Not mSecondoIpProvato
            ' Without a full licence, each switch increments the counter; from the sixth attempt
            ' on, isRedundancy is forced false and only the WatchTime wait remains.
            If isRedundancy AndAlso Not LandadorApplication.License.IsLicenzaFull Then
                mTentativiRidondanza += 1
                If mTentativiRidondanza > 5 Then
                    isRedundancy = False
                End If
            End If
            ' Flipped on every failure, including the waiting path, so attempts alternate between
            ' hosts; with no second host the flag has no effect.
            mSecondIp = Not mSecondIp
            If Not isRedundancy Then
                mSecondoIpProvato = False
                Logger.WriteTrace(testoLog(Risorse.TestiCommon.WaitWatchTime.FormatWith(Me.WatchTime)), True)
                tmrErrore.Interval = Me.WatchTime * 1000
                tmrErrore.Start()
            Else
                mSecondoIpProvato = True
                Me.Connetti()
            End If
        End Sub

        ''' <summary>
        ''' Returns the byte span from var1's start to var2's end, or 0 when it exceeds maxElements,
        ''' which ends the batch. Example: var1 at 10 and var2 at 14 with 4 bytes give 8. For timers
        ''' and counters, addresses are elements and var2 counts NumeroBytes \ 2: var1 at 1 and var2
        ''' at 3 with 2 bytes give 3. A negative span makes CUShort throw; that is logged and 0
        ''' returned.
        ''' </summary>
        Private Function numeroElementi(ByVal var1 As Variabile, ByVal var2 As Variabile, ByVal maxElements As Integer) As UInt16
            Dim n As UInt16
            Try
                If (var1.Tipo = ProtocolArea.Timer OrElse var1.Tipo = ProtocolArea.Counter) Then ' per il timer il numero di bytes da leggere è il doppio
                    n = CUShort(var2.Indirizzo - var1.Indirizzo + ((var2.NumeroBytes) \ 2)) '// e gli indirizzi raddoppiano
                Else
                    n = CUShort(var2.Indirizzo - var1.Indirizzo + var2.NumeroBytes)
                End If
                If (n <= maxElements) Then Return n
                Return 0
            Catch ex As Exception
                Logger.WriteException("numeroElementi: " & vbCrLf & " var1 = " & var1.Name & " - Indirizzo: " & var1.Indirizzo & vbCrLf & " var2 = " & var2.Name & " - Indirizzo: " & var2.Indirizzo & " - NumeroBytes: " & var2.NumeroBytes & vbCrLf & ex.Message, True)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' tmrDelay is disposed and replaced on every connect; since it is declared WithEvents, the
        ''' assignment moves the Handles binding to the new instance. The other timers get Target
        ''' only once, while their SynchronizingObject is still Nothing. mLastValueChange starts
        ''' over, so the 30 s redundancy check counts from the connect.
        ''' </summary>
        Private Sub initTimers()
            If tmrDelay IsNot Nothing Then
                tmrDelay.Dispose()
            End If
            tmrDelay = New System.Timers.Timer() With {.SynchronizingObject = Target}     '  timer che definisce i delay
            If tmrPolling.SynchronizingObject Is Nothing Then
                tmrPolling.SynchronizingObject = Target
                tmrErrore.SynchronizingObject = Target
                tmrUtilizzoRete.SynchronizingObject = Target
            End If
            mLastValueChange = Now
        End Sub


        ''' <summary>
        ''' With no variables it logs, disconnects, marks the connection Errore and returns False, so
        ''' connectedCallback sends no connection request; otherwise it returns True.
        ''' </summary>
        Private Function initPolling() As Boolean
            mVariabileCorrente = 0
            mChannelPh.SetTimeout(mTimeout)
            '  Inizializza lo stato del polling
            mVariabileCorrente = 0
            If mVariabili.Count = 0 Then
                Logger.WriteError(testoLog(Risorse.TestiCommon.InitPolling2.FormatWith("")), True)
                Disconnetti()
                Status = StatoEnum.Errore
                Return False
            End If
            ' One-shot, so a retry happens only when polling restarts it.
            tmrPolling.AutoReset = False

            Me.startUtilizzoRete()

            ' One-shot with interval mDelay; with mDelay 0 the interval is left alone because
            ' callers poll directly.
            tmrDelay.AutoReset = False
            If mDelay > 0 Then
                tmrDelay.Interval = mDelay
            End If

            Return True
        End Function


        '  Questa subroutine va a check per variabili da leggere. Se non ce ne sono va in attesa
        'per un tempo uguale al watch time poi re-inizia la connessione. La routine stabilisce
        'anche gli intervalli di tempo secondo cui vengano riletti gli stati che variano con
        'continuità.


        '  Seleziona la variabile da scambiare e se c'è o meno qualcosa da scrivere. Questa routine
        '  posiziona il puntatore delle variabili all'interno LandadorVariableList già verificando se le
        '  variabili sono attive o meno.
        Private Sub polling()
            ' pollingDispositivo returns True when nothing was sent (nothing due, or an
            ' exception), so the 5 ms timer tries again. False means a request is in flight or a
            ' reconnect started, and a callback will continue the loop.
            If mStato = StatoEnum.Connesso Then
                Try
                    If pollingDispositivo() Then
                        tmrPolling.Start()
                    End If
                Catch ex As Exception
                    Logger.WriteException(testoLog(ex.ToString), True)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' A write is due for an active or subscribed variable that is not in Errore and has Scrivi
        ''' set.
        ''' </summary>
        Private Function daScrivere(v As Variabile) As Boolean
            If Not (v.Attivo OrElse v.Subscribed) OrElse v.Status = StatoEnum.Errore OrElse Not v.Scrivi Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' True when a second host is configured, mSecondoIpProvato is false and no decoded value
        ''' has changed for more than 30 s, for example connected at 10:00:00 with constant values
        ''' until 10:00:31. Unchanging PLC values trigger it just as a silent link does.
        ''' </summary>
        Private Function isNoVarsUpdateAndRedundancy() As Boolean
            If StringExtensions.IsNotEmptyOrWhiteSpace(mHostRemoto2) AndAlso Not mSecondoIpProvato Then
                If (Now - mLastValueChange).TotalSeconds > 30 Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Chooses the next request. Starting at mVariabileCorrente, it cycles once over the sorted
        ''' list for a due write. If none is found, it cycles again for a read that is active or
        ''' subscribed, not in Errore, and whose elapsed ms have reached CurrentRefreshTime.
        ''' Inactive, unsubscribed variables met on the way are marked Disconnesso. Returns True
        ''' when nothing was sent, False when a request went out or a reconnect started.
        ''' </summary>
        Private Function pollingDispositivo() As Boolean
            ' All'inizio non ci sono variabili da leggere o scrivere
            Dim newVariabile As Variabile = Nothing                      ' variabile su cui fare l'operazione (read o write)
            Dim tutteVarNonAttive As Boolean                      '  se tutte le variabili sono non attive
            Dim j As Integer

            ' Variables were added or removed since the snapshot, so it is rebuilt before
            ' indexing.
            If mVariabiliOrdinate.Count <> mVariabili.Count Then
                Logger.WriteTrace(testoLog("Variables count = " & mVariabili.Count & " - " & mVariabiliOrdinate.Count), True)
                updateOrdinamento()
            End If

            Try
                Dim variabiliConnessione As List(Of Variabile) = Nothing
                Dim actualIndexVar As Integer

                If mStato = StatoEnum.Connesso Then
                    j = mVariabiliOrdinate.Count
                    ' An empty list cannot be polled, so this goes through the error path. The
                    ' True result only restarts the timer, whose handler then sees the state is no
                    ' longer Connesso.
                    If j = 0 Then
                        Me.disconnectError()
                        Return True
                    End If

                    variabiliConnessione = mVariabiliOrdinate

                    ' Switches host through disconnectError; False keeps the polling timer stopped
                    ' while the reconnect runs.
                    If isNoVarsUpdateAndRedundancy() Then
                        Me.disconnectError()
                        Logger.WriteTrace(testoLog(Risorse.TestiS7.CambioCPU), True)
                        Return False
                    End If

                    ' The list may have shrunk since the index was set.
                    If mVariabileCorrente >= variabiliConnessione.Count Then
                        mVariabileCorrente = 0
                    End If

                    actualIndexVar = mVariabileCorrente

                    newVariabile = variabiliConnessione(actualIndexVar)
                    While Not Me.daScrivere(newVariabile)
                        '       variabile non scrivibile (non attiva oppure solo lettura)
                        If Not newVariabile.Attivo AndAlso Not newVariabile.Subscribed AndAlso newVariabile.Status <> StatoEnum.Disconnesso Then
                            newVariabile.Status = StatoEnum.Disconnesso
                        End If
                        ' Example with 5 variables starting at 3: indexes 3, 4, 0, 1 and 2 are
                        ' tested, and on returning to 3 the search stops without testing it twice.
                        actualIndexVar = (actualIndexVar + 1) Mod j
                        '      se ho completato il giro senza trovare variabili attive
                        '      tutte le variabili sono non attive
                        newVariabile = variabiliConnessione(actualIndexVar)
                        If actualIndexVar = mVariabileCorrente Then
                            tutteVarNonAttive = True
                            Exit While
                        End If
                    End While
                    '       input: i prossima variabile da passare in esame
                    '       se ho trovato la variabile attiva esco dall'if, altrimenti cerco
                    '       un'altra variabile da scrivere, nessuna variabile attiva alla sorgente da scrivere
                    '       tutte le variabile sono da leggere
                    If tutteVarNonAttive Then
                        tutteVarNonAttive = False
                        newVariabile = variabiliConnessione(actualIndexVar)
                        ' The second pass starts back at mVariabileCorrente, because the first
                        ' pass ended there.
                        While Not (newVariabile.Attivo OrElse newVariabile.Subscribed) OrElse newVariabile.Status = StatoEnum.Errore OrElse newVariabile.MsTrascorsi < newVariabile.CurrentRefreshTime
                            '       variabile non scrivibile (non attiva oppure solo lettura)
                            If Not newVariabile.Attivo AndAlso Not newVariabile.Subscribed AndAlso newVariabile.Status <> StatoEnum.Disconnesso Then
                                newVariabile.Status = StatoEnum.Disconnesso
                            End If
                            actualIndexVar = (actualIndexVar + 1) Mod j
                            '      se ho completato il giro senza trovare variabili attive
                            '      tutte le variabili sono non attive
                            newVariabile = variabiliConnessione(actualIndexVar)
                            If actualIndexVar = mVariabileCorrente Then
                                tutteVarNonAttive = True
                                Exit While
                            End If
                        End While
                    End If
                Else
                    ' Not connected, so nothing is sent.
                    tutteVarNonAttive = True '  se la connessione è bloccata non ci sono variabili attive a prescindere
                End If

                ' input: variabile in esame
                ' output questa sarà la variabile da passare in esame
                If tutteVarNonAttive Then
                    '    esce senza fare niente se non e' attiva la richiesta della lettura o scrittura
                    '    non ci sono variabili attive da scrivere (o comunque per le limitazioni non posso scrivere),
                    '    e nemmeno da leggere; non faccio nulla, quindi mi posiziono su una variabile qualunque
                    Return True
                End If
                '  posiziona il puntatore della variabile corrente sulla variabile letta
                mVariabileCorrente = actualIndexVar
                ' fa il check per le variabili da leggere non attive
                '       dalla pagina delle variabili l'unica cosa da fare e' andare alla variabile successiva
                '       (e' gia' settato l'indice delle variabili)
                Dim var As Variabile = newVariabile
                ' Fills mCurrentVars and mNumElem for the request.
                updateVarList(var)
                mChannelPh.SetTimeout(mTimeout)
                '       controlla che la connessione TCPIP sia aperta
                If Not CType(mChannelPh, ChannelTCP).SocketConnected Then
                    '  se la connessione TCPIP è aperta effettua la richiesta di lettura o scrittura per le variabili
                    Logger.WriteTrace(testoLog("Socket " & Risorse.TestiComuni.disconnesso & "!"), True)
                    ' Socket lost: a pending write is queued again through WriteValue with its
                    ' in-flight flag cleared, then the link is rebuilt. Returns False because the
                    ' reconnect, not the polling timer, restarts the loop.
                    If var.InScrittura Then
                        Dim valoreDaScrivere As Object = var.ValueToWrite
                        var.InScrittura = False
                        var.WriteValue(valoreDaScrivere)
                    End If
                    Disconnetti()
                    Me.Connetti()
                    Return False
                End If
                ' Incremented once per request sent.
                mNumComandi += 1
                '       stabilisce in quale direzione spostarsi sulla lista delle variabili
                '       direzione scrittura
                If var.Scrivi Then
                    '       conta le scritture e incrementa il tempo di inattività
                    mCounterWriteRequests += 1
                    ' Marks the write in flight; errorVariabili reads it to count a write error
                    ' instead of a read error.
                    var.InScrittura = True
                    If var.TipoDati = ProtocolDataType.TYPE_BOOL Then
                        ' BOOL writes address a single bit: byte 4, bit 3 gives bit address 4 * 8
                        ' + 3 = 35.
                        mS7Protocol.WriteBit(CType(var.Tipo, ProtocolArea), var.DataBlock, var.Indirizzo * 8 + var.Bit, var.BytesToWrite)
                    Else
                        mS7Protocol.WriteBytes(CType(var.Tipo, ProtocolArea), var.DataBlock, var.Indirizzo, var.BytesToWrite)
                    End If
                    Logger.WriteTrace(testoLog(Risorse.TestiCommon.ScritturaVariabile.FormatWith(var.Name, var.ValueToWrite.ToString)), True)

                Else
                    '   continua col polling
                    mVariabileCorrente = actualIndexVar
                    ' direzione lettura
                    mCounterReadRequests += 1
                    ' mChannelPh inizializzato in if precedente (routine chiamante)
                    mS7Protocol.ReadBytes(CType(var.Tipo, ProtocolArea), var.DataBlock, var.Indirizzo, mNumElem)
                End If
                ' A request is in flight; its reply callback schedules the next poll.
                Return False

            Catch ex As Exception
                Me.Logger.WriteException(testoLog(ex.ToString), True)
                ' After an exception, True lets the polling timer retry.
                Return True
            End Try

        End Function

        '  sceglie le variabili che possono essere lette nello stesso momento e memorizza l'indice della
        '  prossima variabile da leggere
        Private Sub updateVarList(ByVal var As Variabile)

            ' Builds the batch for the chosen variable, and writes stay alone. Reads extend
            ' forward through the sorted list while the next variable has the same area (and the
            ' same data block for DataBlock), is not in Errore, has no pending write and keeps the
            ' span within mMaxByteData. The largest span becomes mNumElem. The search does not
            ' wrap past the end of the list, and inactive variables may join the batch;
            ' bytesToVariables then skips them.
            If var.IsTimerOrCounter Then
                mNumElem = 1
            Else
                mNumElem = var.NumeroBytes
            End If
            mCurrentVars.Clear()
            '  aggiunge la prima variabile
            mCurrentVars.Add(var)

            If Not var.Scrivi Then '  direzione lettura
                Dim var2 As Variabile
                Dim elementi As UInt16
                For i As Integer = mVariabileCorrente + 1 To mVariabiliOrdinate.Count - 1
                    var2 = VariabiliOrdinate(i)
                    If var2.Tipo <> var.Tipo OrElse var2.Status = StatoEnum.Errore OrElse var2.Scrivi _
                    OrElse (var.Tipo = ProtocolArea.DataBlock AndAlso var.DataBlock <> var2.DataBlock) Then Exit For '  le variabili non sono dello stesso tipo
                    ' Example with mMaxByteData 212: DB1 byte 10 with 2 bytes, then byte 12 with 4
                    ' bytes, gives a span of 6. A further variable at 300 gives a span over 212,
                    ' so numeroElementi returns 0 and the batch stops.
                    elementi = numeroElementi(var, var2, mMaxByteData)
                    If elementi = 0 Then Exit For
                    If elementi > mNumElem Then mNumElem = elementi
                    mCurrentVars.Add(var2)
                Next
            End If
            mNumVariabili = mCurrentVars.Count
        End Sub

        '  va alla prossima variabile
        Private Sub variabileSuccessiva()
            ' Wraps to 0 after the last index.
            mVariabileCorrente = (mVariabileCorrente + 1) Mod mVariabili.Count
        End Sub

        '  immette un record nel file di interscambio
        Private Sub dataLog(ByVal bytes() As Byte, ByVal send As Boolean, ByVal isASCII As Boolean)
            ' Hex output uses BitConverter.ToString, for example "03-00-00-16".
            Dim str As String
            If isASCII Then
                str = ASCIIEncoding.ASCII.GetString(bytes)
            Else
                str = BitConverter.ToString(bytes)
            End If
            Me.dataLog(str, send)
        End Sub
        Private Sub dataLog(ByVal str As String, ByVal send As Boolean)
            Dim strdir As String
            ' "=> " marks data sent, "<= " data received.
            If send Then
                strdir = "=> "
            Else
                strdir = "<= "
            End If
            Logger.WriteDati(testoLog(strdir & str), True)
        End Sub


#End Region

#Region " Metodi "

        ''' <summary>
        ''' Formats every log line of the connection with its name through this resource text.
        ''' </summary>
        Friend Function testoLog(ByVal msg As String) As String
            Return Risorse.TestiCommon.ConnessioneLog.FormatWith(mName, msg)
        End Function

        ''' <summary>
        ''' Also reserves the five internal variable names, so no configured variable can take one
        ''' of them through GetUniqueVarName.
        ''' </summary>
        Public Function IsPresent(ByVal name As String) As Boolean
            For Each val As Variabile In mVariabili
                If val.Name = name Then
                    Return True
                End If
            Next
            If (name = mVariableRefresh.Name) OrElse (name = mVariableReadRequests.Name) OrElse (name = mVariableReadErrors.Name) OrElse (name = mVariableWriteRequests.Name) OrElse (name = mVariableWriteErrors.Name) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Searches only configured variables, not internal ones; returns Nothing when absent.
        ''' </summary>
        Public Function GetVariabile(ByVal name As String) As Variabile
            For Each val As Variabile In Variabili
                If val.Name = name Then
                    Return val
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns name if it is free. A trailing run of 1 to 5 digits is incremented with the same
        ''' zero padding until free: "Tag007" gives "Tag008", and "Tag99" gives "Tag100", since the
        ''' padding only sets a minimum width. Other names get "_1", "_2" and so on: "Motor" gives
        ''' "Motor_1".
        ''' </summary>
        Public Overloads Function GetUniqueVarName(ByVal name As String) As String
            If Not IsPresent(name) Then
                Return name
            End If
            Dim counterReg As New System.Text.RegularExpressions.Regex("\d+$")
            Dim match As System.Text.RegularExpressions.Match = counterReg.Match(name)
            If match.Success And match.Length < 6 Then
                Dim namePrefix As String = name.Substring(0, name.Length - match.Length)
                Dim nameIndex As Integer = CInt(match.Value) + 1
                Dim formatstr As String = New String("0"c, match.Length)
                Do
                    If Not IsPresent(namePrefix & (nameIndex.ToString(formatstr))) Then
                        Return namePrefix & (nameIndex.ToString(formatstr))
                    End If
                    nameIndex += 1
                Loop

            Else
                Dim counter As Integer = 1
                Do
                    If Not IsPresent(name & "_" & CStr(counter)) Then
                        Return name & "_" & CStr(counter)
                    End If
                    counter += 1
                Loop
            End If

        End Function


        ''' <summary>
        ''' Copies mVariabili while holding its lock, then sorts the copy by key with the shared
        ''' Default comparer after setting its ordering. A sort failure is logged and the copy stays
        ''' in collection order. updateVarList relies on neighbours in this order to group reads.
        ''' </summary>
        Private Sub updateOrdinamento()
            mVariabiliOrdinate.Clear()
            SyncLock mVariabili
                mVariabiliOrdinate.AddRange(mVariabili)
            End SyncLock
            Try
                ComparaVariabile.Default.OrdinaPer(ComparaVariabile.TipoComparazione.Key)
                mVariabiliOrdinate.Sort(ComparaVariabile.Default)
            Catch ex As Exception
                Logger.WriteException(ex.ToString, True)
            End Try
        End Sub

        ''' <summary>
        ''' The secondary value is returned only when a second host is configured and mSecondIp is
        ''' true; the same rule applies to the port and TSAP properties below.
        ''' </summary>
        Private ReadOnly Property hostRemotoCorrente As String
            Get
                If StringExtensions.IsEmptyOrWhiteSpace(mHostRemoto2) Then
                    Return mHostRemoto
                Else
                    If mSecondIp Then
                        Return mHostRemoto2
                    Else
                        Return mHostRemoto
                    End If
                End If
            End Get
        End Property

        Private ReadOnly Property portaRemotaCorrente As Integer
            Get
                If StringExtensions.IsEmptyOrWhiteSpace(mHostRemoto2) Then
                    Return mPortaRemota
                Else
                    If mSecondIp Then
                        Return mPortaRemota2
                    Else
                        Return mPortaRemota
                    End If
                End If
            End Get
        End Property


        Private ReadOnly Property localTSAPCorrente As UShort
            Get
                If StringExtensions.IsEmptyOrWhiteSpace(mHostRemoto2) Then
                    Return mLocalTSAP
                Else
                    If mSecondIp Then
                        Return mLocalTSAP2
                    Else
                        Return mLocalTSAP
                    End If
                End If
            End Get
        End Property

        Private ReadOnly Property remoteTSAPCorrente As UShort
            Get
                If StringExtensions.IsEmptyOrWhiteSpace(mHostRemoto2) Then
                    Return mRemoteTSAP
                Else
                    If mSecondIp Then
                        Return mRemoteTSAP2
                    Else
                        Return mRemoteTSAP
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' Every call sets the simulation flag, so calls without an argument, such as reconnects
        ''' from timers, turn simulation off. A disabled connection does nothing, and simulation
        ''' marks the connection and all variables Connesso without I/O. Otherwise timers and
        ''' counters are reset, the list is sorted, and a fresh channel and protocol stack are built
        ''' for the current host. Connect returns before the link is up, and connectedCallback or
        ''' errorCallback continues.
        ''' </summary>
        Public Sub Connetti(Optional simulation As Boolean = False)

            mIsSimulation = simulation
            If mEnabled Then
                If mIsSimulation Then
                    Logger.WriteInfo(testoLog(Risorse.TestiCommon.Connetti.FormatWith(mName)), True)
                    '  verifica se gia' connesso
                    '  inizia il polling                                  
                    Status = StatoEnum.Connesso
                    For Each i In Variabili
                        i.Status = StatoEnum.Connesso
                    Next

                Else

                    '  inizializza i timer
                    initTimers()
                    '  imposta i contatori ai valori di default
                    ResetCounter()
                    updateOrdinamento()

                    Dim tcpParameters As New Landador.DriverIO.TCPParameters(hostRemotoCorrente, portaRemotaCorrente)

                    ' The previous channel is closed first so its socket does not stay open under
                    ' the new one.
                    If mChannelPh IsNot Nothing Then mChannelPh.Disconnect()
                    mChannelPh = New Landador.DriverIO.ChannelTCP(tcpParameters)
                    mChannelPh.SetTimeout(mTimeout)
                    ' Each layer wraps the one below: TPKT over the channel, IsoTP over TPKT,
                    ' S7Protocol over IsoTP.
                    mTPKT = New TPKT(mChannelPh)
                    mIsoTP = New IsoTP(mTPKT)
                    mS7Protocol = New S7Protocol(mIsoTP)

                    ' The channel reports connect, timeout, raw frames and errors. The upper
                    ' layers report errors, and S7Protocol also reports the S7 connection, read
                    ' replies, write confirmations and PLC error responses.
                    With mChannelPh
                        .ErrorCallback = AddressOf errorCallback
                        .ConnectedCallback = AddressOf connectedCallback
                        .TimeoutCallback = AddressOf timeoutCallback
                        .LogCallback = AddressOf logCallback
                    End With

                    With mTPKT
                        .ErrorCallback = AddressOf errorCallback
                    End With

                    With mIsoTP
                        .ErrorCallback = AddressOf errorCallback
                    End With

                    With mS7Protocol
                        .ErrorCallback = AddressOf errorCallback
                        .ErrorResponseCallback = AddressOf errorResponseCallback
                        .ConnectedCallback = AddressOf S7connectedCallback
                        .ReadBytesCallback = AddressOf readBytesHandler
                        .WriteCallback = AddressOf writeHandler
                    End With
                    Logger.WriteTrace(testoLog(Risorse.TestiCommon.Connetti.FormatWith(hostRemotoCorrente & ":" & portaRemotaCorrente)), True)
                    mChannelPh.Connect()
                End If
            End If
        End Sub


        ''' <summary>
        ''' Stopping tmrErrore also cancels a pending reconnect; disconnectError starts it again
        ''' after calling this. In simulation only the status changes. The Status setter marks
        ''' variables Disconnesso and stops the presence timer.
        ''' </summary>
        Public Sub Disconnetti()

            If Not mIsSimulation Then

                tmrErrore.Stop()
                tmrUtilizzoRete.Stop()
                tmrPolling.Stop()
                tmrDelay.Stop()


                If mChannelPh IsNot Nothing Then
                    mChannelPh.Disconnect()
                    mChannelPh = Nothing
                End If

            End If
            Status = StatoEnum.Disconnesso
            Me.Logger.WriteTrace(testoLog(Risorse.TestiComuni.disconnesso), True)

        End Sub
#End Region

#Region " Metodi aggiunti "

        ''' <summary>
        ''' Calls Refresh on every configured variable; WriteVarInternal calls it when the internal
        ''' Refresh variable is set.
        ''' </summary>
        Public Sub Refresh()
            For Each var As Variabile In Variabili
                var.Refresh()
            Next

        End Sub
        ''' <summary>
        ''' Round-trips through XmlSerializer, so only serialized members reach the clone. XmlIgnore
        ''' members such as Target, Status, Parent and the counters are not copied, and the clone
        ''' gets its own internal variables and timers from Sub New.
        ''' </summary>
        Public Function DeepClone() As Connessione
            Dim stream As New MemoryStream
            Dim xs As New XmlSerializer(Me.GetType())
            xs.Serialize(stream, Me)
            stream.Position = 0
            Return DirectCast(xs.Deserialize(stream), Connessione)

        End Function

        ''' <summary>
        ''' Goes through the properties, so the internal counter variables are zeroed too.
        ''' </summary>
        Public Sub ResetCounter()
            Me.CounterReadRequests = 0
            Me.CounterReadErrors = 0
            Me.CounterWriteRequests = 0
            Me.CounterWriteErrors = 0
        End Sub

        <XmlIgnore()>
        Public ReadOnly Property VariabiliOrdinate As List(Of Variabile)
            Get
                Return mVariabiliOrdinate
            End Get
        End Property


        <XmlIgnore()>
        Public Property CounterReadRequests As UInteger
            Get
                Return mCounterReadRequests
            End Get
            Set(value As UInteger)
                mCounterReadRequests = value
                mVariableReadRequests.Value = mCounterReadRequests
            End Set
        End Property

        <XmlIgnore()>
        Public Property CounterReadErrors As UInteger
            Get
                Return mCounterReadErrors
            End Get
            Set(value As UInteger)
                mCounterReadErrors = value
                mVariableReadErrors.Value = mCounterReadErrors
            End Set
        End Property

        <XmlIgnore()>
        Public Property CounterWriteRequests As UInteger
            Get
                Return mCounterWriteRequests
            End Get
            Set(value As UInteger)
                mCounterWriteRequests = value
                mVariableWriteRequests.Value = mCounterWriteRequests
            End Set
        End Property

        <XmlIgnore()>
        Public Property CounterWriteErrors As UInteger
            Get
                Return mCounterWriteErrors
            End Get
            Set(value As UInteger)
                mCounterWriteErrors = value
                mVariableWriteErrors.Value = mCounterWriteErrors
            End Set
        End Property

        Public ReadOnly Property Variabili As Variabili
            Get
                Return mVariabili
            End Get
        End Property


        ''' <summary>
        ''' Builds a new list on each call with the variables whose ProtocolAreaToString equals
        ''' name; the list is empty when none match.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As List(Of Variabile)
            Get
                Dim result As New List(Of Variabile)
                Dim variable As Variabile
                For Each variable In mVariabili
                    If variable.ProtocolAreaToString = name Then
                        result.Add(variable)
                    End If
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Same as the default Item property.
        ''' </summary>
        Public ReadOnly Property Variables(ByVal name As String) As List(Of Variabile)
            Get
                Return Item(name)
            End Get
        End Property

        ''' <summary>
        ''' -1 when there is no project or it has no connections; otherwise the position in the
        ''' project's list.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                If LandadorApplication.Progetto Is Nothing OrElse _
                 LandadorApplication.Progetto.Connessioni Is Nothing OrElse _
                 LandadorApplication.Progetto.Connessioni.Count = 0 Then
                    Return -1
                Else
                    Return LandadorApplication.Progetto.Connessioni.IndexOf(Me)
                End If
            End Get
        End Property


#End Region

#Region "Configurazione OPC"

        ''' <summary>
        ''' Internal variables get Good quality at once; configured variables start NotConnected
        ''' until polling updates them.
        ''' </summary>
        Friend Sub AddTags()
            For Each var As VarInternal In mVariabiliInterne
                LandadorApplicationOpc.AddTag(var, Quality.Good)
            Next
            For Each var As Variabile In mVariabili
                LandadorApplicationOpc.AddTag(var, Quality.NotConnected)
            Next

        End Sub
        Friend Overridable Sub RemoveTags()
            For Each var As VarInternal In mVariabiliInterne
                LandadorApplicationOpc.RemoveTag(var, Quality.Good)
            Next
            For Each var As Variabile In mVariabili
                LandadorApplicationOpc.RemoveTag(var, Quality.Good)
            Next
        End Sub

        ''' <summary>
        ''' Only the Refresh variable has behaviour: a value that converts to True refreshes all
        ''' variables, and a failed conversion counts as False. Both the variable and the ByRef
        ''' newVal are then set back to False, so it acts as a momentary command. Writes to the
        ''' other internal variables are accepted as they are.
        ''' </summary>
        Friend Overridable Function WriteVarInternal([var] As VarInternal, ByRef newVal As Object) As Boolean
            If [var] Is mVariableRefresh Then
                Dim toRefresh As Boolean
                Try
                    toRefresh = CType(newVal, Boolean)
                Catch
                    toRefresh = False
                End Try
                If toRefresh Then
                    Me.Refresh()
                End If
                [var].Value = False
                newVal = False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Routes the interface call through the overridable method, so overrides of
        ''' WriteVarInternal apply through IParentObject.
        ''' </summary>
        Private Function IParentObject_WriteVarInternal(var As VarInternal, ByRef newVal As Object) As Boolean Implements IParentObject.WriteVarInternal
            Return WriteVarInternal([var], newVal)
        End Function
#End Region

        ''' <summary>
        ''' Removes variables whose data type, area and PLC type have no entry in the configured
        ''' definitions; Logo is looked up as S7_200. Removal happens after the loop so the
        ''' collection is not modified while it is being enumerated.
        ''' </summary>
        Public Sub CheckVariables()
            Dim variable As Variabile
            Dim variablesRemove As New List(Of Variabile)

            Dim tipoCpu As Integer

            If IsS7200Type Then
                tipoCpu = CpuTypes.S7_200
            Else
                tipoCpu = CpuType
            End If


            For Each variable In Me.Variabili
                If LandadorApplication.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(variable.TipoDati, variable.Tipo, tipoCpu) Is Nothing Then
                    variablesRemove.Add(variable)
                End If
            Next
            For Each variable In variablesRemove
                Me.Variabili.Remove(variable)
            Next
        End Sub

        ''' <summary>
        ''' Returns the connection name wherever the connection is shown as text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return mName
        End Function
    End Class


End Namespace
