Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Driver
    ''' <summary>
    ''' Base of a PLC connection: the synchronizing target, the status event and the measure of
    ''' network use. Every second the idle time counted by the polling timer and the number of
    ''' commands sent give UtilizzoRete (% of the time busy) and TempoPerComando (ms per command).
    ''' </summary>
    Public MustInherit Class ConnessioneBase
        Private Const IntervalloUtilizzoRete As Double = 1000

        Protected mTarget As ISynchronizeInvoke
        Protected mTempoInattivita As Double
        Protected mNumComandi As Integer
        Protected WithEvents tmrUtilizzoRete As New System.Timers.Timer(IntervalloUtilizzoRete)

        Private mUtilizzoRete As Integer
        Private mTempoPerComando As Double

        Public Event StatusChanged As EventHandler
        Public Event UtilizzoReteChanged As EventHandler

        <XmlIgnore()>
        Public Property Target As ISynchronizeInvoke
            Get
                Return mTarget
            End Get
            Set(ByVal value As ISynchronizeInvoke)
                mTarget = value
            End Set
        End Property

        <XmlIgnore()>
        Public ReadOnly Property UtilizzoRete As Integer
            Get
                Return mUtilizzoRete
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property TempoPerComando As Double
            Get
                Return mTempoPerComando
            End Get
        End Property

        ''' <summary>
        ''' Like VarChanged, the event is posted to Target when it needs marshalling.
        ''' </summary>
        Protected Sub OnStatusChanged()
            If mTarget IsNot Nothing AndAlso mTarget.InvokeRequired Then
                mTarget.BeginInvoke(StatusChangedEvent, New Object() {Me, EventArgs.Empty})
            Else
                RaiseEvent StatusChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Sub startUtilizzoRete()
            mTempoInattivita = 0
            mNumComandi = 0
            tmrUtilizzoRete.Start()
        End Sub

        Private Sub tmrUtilizzoRete_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrUtilizzoRete.Elapsed
            Dim occupato As Double = Math.Max(0, tmrUtilizzoRete.Interval - mTempoInattivita)
            mUtilizzoRete = CInt(occupato * 100 / tmrUtilizzoRete.Interval)
            If mNumComandi > 0 Then
                mTempoPerComando = Math.Round(occupato / mNumComandi, 1)
            Else
                mTempoPerComando = 0
            End If
            mTempoInattivita = 0
            mNumComandi = 0
            RaiseEvent UtilizzoReteChanged(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
