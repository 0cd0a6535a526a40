' Shows one driver connection as a tree node whose icon follows the connection status and whose
' tooltip shows network usage while connected. Its children are one NodoArea per distinct protocol
' area among the connection's variables, rebuilt by UpdateSubNodes on the UI thread. A rebuild is
' triggered in one of two ways. Variable changes trigger it directly when the driver is stopped
' and this node or one of its children is selected. Setting SubnodesToUpdate triggers it through a
' one-shot 500 ms timer. After Dispose drops the connection, a rebuild just empties the children.
Imports Landador.Driver
Imports Landador.Extensions

Namespace Finestre
Friend Class NodoConnessione
    Inherits System.Windows.Forms.TreeNode
    Implements IDisposable

#Region "Variabili"
    ' Socket della connessione
    Private WithEvents mConn As Connessione
    ''' <summary>
    ''' Signature used to post UpdateSubNodes back onto the TreeView's thread.
    ''' </summary>
    Private Delegate Sub UpdateSubNodesDelegate()
    ''' <summary>
    ''' Set through SubnodesToUpdate and cleared when the timer fires, just before the rebuild.
    ''' </summary>
    Private mSubnodesToUpdate As Boolean
    ''' <summary>
    ''' One-shot delay timer: each set of SubnodesToUpdate restarts it, so a burst of requests
    ''' produces one rebuild 500 ms after the last request.
    ''' </summary>
    Private WithEvents mTimer As New Timers.Timer(500)
#End Region
#Region "New"
    Public Sub New(ByVal conn As Connessione)
        MyBase.New()
        Me.mConn = conn
        ' Aggiorna il testo
        MyBase.Text = conn.Name
        MyBase.Name = conn.Name
        Me.mConn.Target = modMain.LandadorApplication.FormMain
        ' Elapsed is raised on the main form's thread, so the handler can touch tree nodes
        ' directly; with AutoReset off it fires once per Start.
        mTimer.SynchronizingObject = modMain.LandadorApplication.FormMain
        mTimer.AutoReset = False
    End Sub

    Private ReadOnly Property LandadorApplication() As LandadorApplication
        Get
            Return modMain.LandadorApplication
        End Get
    End Property
#End Region
#Region "Proprieta'"
    Public ReadOnly Property Connessione() As Connessione
        Get
            Return Me.mConn
        End Get
    End Property
    Public Overloads Sub UpdateName()
        MyBase.Text = Me.mConn.Name
        MyBase.Name = Me.mConn.Name
    End Sub
#End Region
#Region "Private"
#Region "Metodi"

#End Region
#Region "Eventi mConn"
    Private Sub mConn_StatusChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConn.StatusChanged
        ' The status name is used as the image key, so each status is drawn with the image of that
        ' name in the TreeView's image list.
        Dim strKey As String = Me.mConn.Status.ToString
        ' Aggiorna le immagini
        MyBase.ImageKey = strKey
        MyBase.SelectedImageKey = strKey
        ' Area children take the same icon, so the whole branch shows the connection status.
        For Each node As TreeNode In Me.Nodes
            node.ImageKey = strKey
            node.SelectedImageKey = strKey
        Next
        aggiornaTooltip()
    End Sub

    Private Sub mConn_VarChanged(sender As Object, e As Connessione.VarChangedEventArgs) Handles mConn.VarChanged
        Try
            ' While the driver runs, the main form refreshes the variables. Otherwise the subtree
            ' is rebuilt only when this node or one of its direct children is selected.
            If LandadorApplication.DriverAvviato Then
                ' Aggiorna la variabile nella form principale
                LandadorApplication.FormMain.VariablesUpdate(Me)
            Else
                ' Verifica se il nodo connessione e' selezionato
                Dim selected As Boolean = Me.IsSelected
                If Not selected AndAlso LandadorApplication.FormMain.TV.SelectedNode IsNot Nothing Then
                    If LandadorApplication.FormMain.TV.SelectedNode.Parent IsNot Nothing Then
                        selected = (LandadorApplication.FormMain.TV.SelectedNode.Parent Is Me)
                    End If
                End If
                If selected Then UpdateSubNodes()
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failed refresh does not escape the
            ' connection's event.
            LandadorApplication.Logger.WriteError("mConn_VarChanged: " & ex.ToString, True)
        End Try
    End Sub

    Private Sub mConn_UtilizzoReteChanged(sender As Object, e As EventArgs) Handles mConn.UtilizzoReteChanged
        aggiornaTooltip()
    End Sub

    Private Sub aggiornaTooltip()
        ' The tooltip is filled only when connected with TempoPerComando above zero; connected
        ' with TempoPerComando 0, or any other status, gives an empty tooltip.
        If Me.mConn.Status = StatoEnum.Connesso AndAlso Me.mConn.TempoPerComando > 0 Then
            ToolTipText = Risorse.TestiCommon.UtilizzoRete.FormatWith(Me.mConn.UtilizzoRete, Me.mConn.TempoPerComando)
        Else
            ToolTipText = String.Empty
        End If

    End Sub
#End Region
#End Region
#Region "Public"
    ''' <summary>
    ''' Mantiene i subnodes aggiornati
    ''' </summary>
    Public Sub UpdateSubNodes()
        ' Assumes the node is attached to a TreeView. A call from another thread is posted with
        ' BeginInvoke and returns at once; the rebuild then runs on the UI thread.
        If Me.TreeView.InvokeRequired Then
            Dim d As New UpdateSubNodesDelegate(AddressOf UpdateSubNodes)
            Me.TreeView.BeginInvoke(d)
            Exit Sub
        End If
        ' The Static local is kept per node instance. Calls within 500 ms of the last run are
        ' dropped, not queued.
        Static lastRun As New DateTime(2000, 1, 1)
        If (Now - lastRun).TotalMilliseconds < 500 Then Exit Sub
        lastRun = Now

        ' Once Dispose has cleared mConn, a rebuild only removes all area nodes.
        If Me.mConn Is Nothing Then
            Me.Nodes.Clear()
            Exit Sub
        End If

        ' Fa inserire le variabili come nodi
        Dim vars As New List(Of Variabile)
        vars.AddRange(Me.mConn.Variabili)
        ' Sets the ordering on a shared comparer before sorting, so missing area nodes are
        ' appended in the order of the first variable met by address.
        ComparaVariabile.Default.OrdinaPer(ComparaVariabile.TipoComparazione.Indirizzo)
        vars.Sort(ComparaVariabile.Default)
        ' Inserisce le aree che mancano
        For Each var As Variabile In vars
            Dim strArea As String = var.ProtocolAreaToString
            ' The key lookup works because NodoArea uses the area string as Name.
            If Not Me.Nodes.ContainsKey(strArea) Then
                Dim n As New NodoArea(strArea)
                n.ImageKey = Me.ImageKey
                n.SelectedImageKey = Me.SelectedImageKey
                Me.Nodes.Add(n)
            End If
        Next
        ' Leva i nodi che non comparvo
        For i As Integer = Me.Nodes.Count - 1 To 0 Step -1
            Dim n As TreeNode = Me.Nodes(i)
            Dim found As Boolean = False
            For Each var As Variabile In vars
                If var.ProtocolAreaToString = n.Name Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then Me.Nodes.Remove(n)
        Next

        ' Aggiorna i controlli
        Me.LandadorApplication.FormMain.AggiornaGrids()
    End Sub

    Public Property SubnodesToUpdate() As Boolean
        Get
            Return mSubnodesToUpdate
        End Get
        Set(ByVal value As Boolean)
            ' Restarting the timer on every set pushes the rebuild 500 ms past the latest request.
            mSubnodesToUpdate = value
            mTimer.Stop()
            mTimer.Start()
        End Set
    End Property
#End Region
#Region "Implements"
    ' IDisposable
#Region " IDisposable Support "
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated Dispose calls do nothing further.
        If Not Me.disposedValue Then
            If disposing Then
                ' With mConn cleared, later UpdateSubNodes calls empty the children instead of
                ' reading the connection.
                Me.mConn = Nothing
                mTimer.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

    Private Sub mTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
        mTimer.Stop()
        SyncLock Me
            ' The flag is cleared before the rebuild, so a request made during the rebuild stays
            ' set and restarts the timer.
            mSubnodesToUpdate = False
        End SyncLock
        UpdateSubNodes()
    End Sub


End Class
End Namespace
