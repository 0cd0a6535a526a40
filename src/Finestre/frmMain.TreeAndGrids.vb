' Runs the main window's connection tree, its two data grids and its status bar while the driver
' is started or stopped. Start and Stop change `DriverAvviato` and then call `aggiornaMenu` and
' `AggiornaGrids`. `AggiornaGrids` reads that flag to lock editing and recolour columns, then
' binds the variables grid to whatever the tree's selected node points at. Selecting a tree node
' triggers the same refresh, and `VariablesUpdate` repeats it at most every 400 ms. The handlers
' share the form fields `mClicks`, `mSortingCol`, `mIsColumnResizing`, `mWriteDisabled` and
' `mLastGridRefresh`, each set by one handler and read by another.
Imports Landador.Configurazione
Imports Landador.Utils
Imports Landador.Extensions
Imports Landador.Database
Imports Landador.Driver
Imports Landador.Modbus
Imports Landador.Risorse
Imports Landador.Utility
Imports Landador.Win32.API

Imports C1.Win.C1FlexGrid
Imports System.Configuration


Namespace Finestre
Partial Friend Class frmMain
  Inherits System.Windows.Forms.Form
  Implements ILandadorFormMain

#Region " Start/Stop "
  ''' <summary>
  ''' Connects every connection, passing the Simulation menu check, then runs the license check, and
  ''' only then marks the driver as started. If any step throws, the message box is the only
  ''' feedback, and the menu and grids are not refreshed.
  ''' </summary>
  Private Sub msStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStart.Click
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
    With mLandadorApplication
      .Logger.WriteInfo(TestiCommon.strOPCServer2 & App.VersioneConRevisione, True)
      Try
        .Progetto.ConnectAll(msStrumentiSimulation.Checked)
        .License.LicenseControl(True)
        ' Set only after connecting and licensing succeed, because `AggiornaGrids` uses this flag
        ' to lock configuration editing and to show the Status column.
        .DriverAvviato = True

        aggiornaMenu()
        AggiornaGrids()
      Catch ex As Exception
        MessageBox.Show(ex.Message, "S7.Net to Modbus", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End With
    ' Sits outside the Try block, and the Catch swallows the exception, so the wait cursor is
    ' cleared after a failed start too.
    System.Windows.Forms.Cursor.Current = Cursors.Default

  End Sub

  Private Sub msStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStop.Click
    Me.StopRunning()
  End Sub

  ''' <summary>
  ''' Runs in the reverse order to start: license off and flag cleared first, then disconnect. There
  ''' is no exception handling here, so a failure in any step reaches the caller before the menu and
  ''' grids are refreshed.
  ''' </summary>
  Public Sub StopRunning() Implements ILandadorFormMain.StopRunning
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
    With mLandadorApplication
      .License.LicenseControl(False)
      .DriverAvviato = False
      .Progetto.DisconnectAll()
      .Logger.WriteInfo(TestiCommon.strOPCServer4, True)

      aggiornaMenu()
      AggiornaGrids()
    End With
    System.Windows.Forms.Cursor.Current = Cursors.Default
  End Sub

#End Region

#Region "TreeView"
  ''' <summary>
  ''' Rebuilds the whole tree from the project's connections, and each connection node adds its own
  ''' sub-nodes. The rebuild is wrapped in BeginUpdate/EndUpdate so the control repaints once rather
  ''' than once per node.
  ''' </summary>
  Private Sub updateTV()
    With Me.TV
      .BeginUpdate()
      .Nodes.Clear()

      Dim nodo As NodoConnessione
      For Each conn As Connessione In mLandadorApplication.Progetto.Connessioni
        nodo = New NodoConnessione(conn)
        .Nodes.Add(nodo)
        nodo.UpdateSubNodes()
      Next

      .EndUpdate()
      .ExpandAll()
    End With

    ' Clearing the source first forces the binding source to re-read the list even when the same
    ' `Connessioni` instance is assigned again.
    Me.bsConnessione.DataSource = Nothing
    Me.bsConnessione.DataSource = mLandadorApplication.Progetto.Connessioni
    ' Changing the selection raises AfterSelect, which refreshes the grids and the Edit menu for
    ' the first connection.
    If Me.TV.Nodes.Count > 0 Then Me.TV.SelectedNode = Me.TV.Nodes.Item(0)
  End Sub

  ''' <summary>
  ''' Opens the connection dialog only when a connection node is selected; area nodes and an empty
  ''' selection do nothing.
  ''' </summary>
  Private Sub TV_Proprietà()
    Dim nodo As TreeNode = Me.TV.SelectedNode
    If nodo IsNot Nothing AndAlso Me.IsNodoConnessione(nodo) Then
      With New frmConnessioni(mLandadorApplication, CType(nodo, NodoConnessione))
        .ShowDialog(Me)
      End With
    End If
  End Sub

  Private Sub tv_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
    Me.AggiornaGrids()
    Me.aggiornaMenuEdit()
  End Sub

  Private Sub TV_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.DoubleClick
    Me.TV_Proprietà()
  End Sub

  ''' <summary>
  ''' Stores the click count so the BeforeExpand and BeforeCollapse handlers can tell a double-click
  ''' apart. A right-click also selects the node under the pointer, so context-menu commands act on
  ''' that node.
  ''' </summary>
  Private Sub tv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TV.MouseDown
    mClicks = e.Clicks
    Me.ActiveControl = Me.TV

    ' `Nodes.Count` is used as a Boolean here, so any non-zero count counts as true.
    If Me.TV.Nodes.Count Then
      If e.Button = System.Windows.Forms.MouseButtons.Right Then
        Dim nodo As TreeNode
        Dim pt As New Point
        pt.X = e.X
        pt.Y = e.Y
        nodo = Me.TV.GetNodeAt(pt)
        If nodo IsNot Nothing Then Me.TV.SelectedNode = nodo
      End If
    End If
  End Sub

  ''' <summary>
  ''' A double-click normally toggles the node as well as opening its properties. Cancelling when
  ''' two clicks were recorded keeps the node as it was, and resetting the counter limits the cancel
  ''' to that one toggle.
  ''' </summary>
  Private Sub tv_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeCollapse
    If mClicks = 2 Then
      mClicks = 0
      e.Cancel = True
    End If
  End Sub

  Private Sub tv_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeExpand
    If mClicks = 2 Then
      mClicks = 0
      e.Cancel = True
    End If
  End Sub
#End Region

#Region "Aggiornamento stato"
  ''' <summary>
  ''' Editing is allowed only while the driver is stopped. Editable columns get the LemonChiffon
  ''' background, and locked ones take column 1's style colour. The variables grid is bound to all
  ''' of a connection's variables when the connection node is selected, to one area when an area
  ''' node is selected, and to nothing otherwise. Exceptions are logged rather than shown, and
  ''' `updateSalvataggioValori(True)` runs on every path, including the early exit.
  ''' </summary>
  Public Sub AggiornaGrids()
    Try
      Dim conn As Connessione
      Dim colorBackground As Color = System.Drawing.Color.LemonChiffon
      Dim colorFixedBackground As Color = Me.grdVariabili.Cols(1).Style.BackColor
      Me.bsConnessione.ResetBindings(False)

      Me.grdConnessioni.AllowEditing = Not mLandadorApplication.DriverAvviato
      Me.grdVariabili.Cols(grdVariabiliCols.Scalata).AllowEditing = Not mLandadorApplication.DriverAvviato
      Me.grdVariabili.Cols(grdVariabiliCols.Attivo).AllowEditing = Not mLandadorApplication.DriverAvviato
      Me.grdVariabili.Cols(grdVariabiliCols.TipoDati).AllowEditing = Not mLandadorApplication.DriverAvviato
      Me.grdVariabili.Cols(grdVariabiliCols.Name).Style.BackColor = colorBackground
      If mLandadorApplication.DriverAvviato Then
        Me.grdConnessioni.Cols(grdConnessioniCols.Name).Style.BackColor = colorFixedBackground
        Me.grdConnessioni.Cols(grdConnessioniCols.HostRemoto).Style.BackColor = colorFixedBackground
        Me.grdConnessioni.Cols(grdConnessioniCols.PortaRemota).Style.BackColor = colorFixedBackground
        Me.grdVariabili.Cols(grdVariabiliCols.Scalata).Style.BackColor = colorFixedBackground
        Me.grdVariabili.Cols(grdVariabiliCols.TipoDati).Style.BackColor = colorFixedBackground
      Else
        Me.grdConnessioni.Cols(grdConnessioniCols.Name).Style.BackColor = colorBackground
        Me.grdConnessioni.Cols(grdConnessioniCols.HostRemoto).Style.BackColor = colorBackground
        Me.grdConnessioni.Cols(grdConnessioniCols.PortaRemota).Style.BackColor = colorBackground
        Me.grdVariabili.Cols(grdVariabiliCols.Scalata).Style.BackColor = colorBackground
        Me.grdVariabili.Cols(grdVariabiliCols.TipoDati).Style.BackColor = colorBackground
      End If

      ' Any selection other than a connection or an area, including no selection, clears the
      ' variables grid and leaves before the Status column is touched.
      Select Case Me.getSelectedNode
        Case SelectedControl.PLC
          conn = CType(Me.TV.SelectedNode, NodoConnessione).Connessione
        Case SelectedControl.Area
          conn = CType(Me.TV.SelectedNode.Parent, NodoConnessione).Connessione
        Case Else
          Me.bsVariabile.DataSource = Nothing
          Me.updateSalvataggioValori(True)
          Exit Sub
      End Select

      Me.grdVariabili.Cols(grdVariabiliCols.Status).Visible = mLandadorApplication.DriverAvviato

      If Me.getSelectedNode = SelectedControl.PLC Then
        ' When the grid is already bound to this same list, only the values are re-read, so the
        ' current binding stays in place instead of the grid being rebound.
        If Me.bsVariabile.DataSource Is conn.Variabili Then
          Me.bsVariabile.ResetBindings(False)
        Else
          Me.bsVariabile.DataSource = conn.Variabili
        End If
      Else
        ' The area's variables are looked up in the connection by the tree node's `Name`, so the
        ' node name must match the area key.
        Me.bsVariabile.DataSource = conn.Item(Me.TV.SelectedNode.Name)
      End If
    Catch ex As Exception
      mLandadorApplication.Logger.WriteException(ex.ToString, True)
    End Try

    Me.updateSalvataggioValori(True)
  End Sub

#Region "Grid selection"
  ''' <summary>
  ''' Selects a single row by passing the same index as both the top and bottom of the range.
  ''' </summary>
  Public Overloads Sub GridSelection(ByVal topRow As Integer)
    Me.GridSelection(topRow, topRow)
  End Sub

  ''' <summary>
  ''' Ignores the call when the grid is hidden, when the range is reversed, or when it starts below
  ''' row 1. A bottom row past the end is clamped to the last row. Example: with `Rows.Count` = 5,
  ''' `GridSelection(3, 9)` selects rows 3 to 4.
  ''' </summary>
  Private Overloads Sub GridSelection(ByVal topRow As Integer, ByVal bottomRow As Integer)
    If Me.grdVariabili.Visible Then
      With Me.grdVariabili
        If topRow > bottomRow OrElse topRow < 1 Then Exit Sub

        If topRow > .Rows.Count - 1 Then topRow = .Rows.Count - 1
        If bottomRow > .Rows.Count - 1 Then bottomRow = .Rows.Count - 1
        .Row = topRow
        .RowSel = bottomRow
      End With
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Edits in the connections grid always mark the project as modified.
  ''' </summary>
  Private Sub grd_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdVariabili.AfterEdit, grdConnessioni.AfterEdit
    If sender Is Me.grdVariabili Then
      ' Editing the NuovoValore column writes a value to the device, not the configuration, so it
      ' does not mark the project as modified.
      If e.Col <> grdVariabiliCols.NuovoValore Then mLandadorApplication.Modificato = True
    Else
      mLandadorApplication.Modificato = True
    End If
  End Sub

  ''' <summary>
  ''' A right-click focuses the grid and moves the cursor to the clicked data row. If that row is
  ''' already inside the selection, the selection is kept, so a multi-row selection survives for the
  ''' context menu.
  ''' </summary>
  Private Sub grd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdVariabili.MouseDown, grdConnessioni.MouseDown
    Dim grd As C1FlexGrid = CType(sender, C1FlexGrid)


    If e.Button = Windows.Forms.MouseButtons.Right Then
      With grd
        .Focus()
        Dim hti As HitTestInfo = .HitTest(e.X, e.Y)

        If hti.Row >= .Rows.Fixed Then

          If Not .Selection.ContainsRow(hti.Row) Then
            .Col = hti.Column
            .Row = hti.Row
          End If

        End If
      End With
    End If
    ' For the connections grid, any button press then moves the tree selection to the current
    ' row's connection, which in turn refreshes the variables grid.
    If grd IsNot Nothing Then
      If (grd.Row > -1) AndAlso (grd Is Me.grdConnessioni) Then Me.TV.SelectedNode = GetNodoConnessione(CType(grd.Rows(grd.Row).DataSource, Connessione))
    End If
  End Sub

  ''' <summary>
  ''' A double-click on a cell cancels the grid's own double-click handling and opens the properties
  ''' dialog for that row's variable or connection instead.
  ''' </summary>
  Private Sub grd_BeforeDoubleClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grdVariabili.BeforeDoubleClick, grdConnessioni.BeforeDoubleClick
    Dim grd As C1FlexGrid = CType(sender, C1FlexGrid)

    Dim hti As HitTestInfo = grd.HitTest(e.X, e.Y)
    If hti.Type = HitTestTypeEnum.Cell Then
      e.Cancel = True
      If grd Is Me.grdVariabili Then
        varPropertyFromRow(hti.Row)
      Else
        connPropertyFromRow(hti.Row)
      End If
    End If
  End Sub

  Private Sub grdVariabili_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles grdVariabili.AfterSort
    Me.grdVariabili.ShowSortAt(e.Order, e.Col)
  End Sub

  ''' <summary>
  ''' The chosen column sets the mode of the shared `ComparaVariabile.Default` comparer, and the
  ''' bound list is then sorted in place. Columns without a comparison mode cancel sorting
  ''' altogether.
  ''' </summary>
  Private Sub grdVariabili_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles grdVariabili.BeforeSort
    ' The column is remembered so that `gridShowSort` can redraw the sort glyph after later
    ' periodic refreshes.
    mSortingCol = e.Col
    With ComparaVariabile.Default
      Select Case mSortingCol
        Case grdVariabiliCols.Name
          .OrdinaPer(ComparaVariabile.TipoComparazione.Name)
        Case grdVariabiliCols.Indirizzo
          .OrdinaPer(ComparaVariabile.TipoComparazione.Indirizzo)
        Case grdVariabiliCols.Scalata
          .OrdinaPer(ComparaVariabile.TipoComparazione.Scalata)
        Case grdVariabiliCols.TipoDati
          .OrdinaPer(ComparaVariabile.TipoComparazione.TipoDati)
        Case grdVariabiliCols.Attivo
          .OrdinaPer(ComparaVariabile.TipoComparazione.Attiva)
        Case grdVariabiliCols.Sottoscritta
          .OrdinaPer(ComparaVariabile.TipoComparazione.Sottoscritta)
        Case grdVariabiliCols.Description
          .OrdinaPer(ComparaVariabile.TipoComparazione.Description)
        Case grdVariabiliCols.CurrentRefreshTime
          .OrdinaPer(ComparaVariabile.TipoComparazione.CurrentRefreshTime)
        Case grdVariabiliCols.Status
          .OrdinaPer(ComparaVariabile.TipoComparazione.Status)
        Case grdVariabiliCols.LastReadTime
          .OrdinaPer(ComparaVariabile.TipoComparazione.LastReadTime)
        Case Else
          e.Cancel = True
          Exit Sub
      End Select
    End With

    ' This cast requires `bsVariabile` to be bound to a `List(Of Variabile)`.
    CType(Me.bsVariabile.DataSource, List(Of Variabile)).Sort(ComparaVariabile.Default)
    Me.grdVariabili.Refresh()
  End Sub

  ''' <summary>
  ''' Redraws the sort glyph from the comparer's current direction, and only once a column above 0
  ''' has been recorded by BeforeSort.
  ''' </summary>
  Private Sub gridShowSort()
    If mSortingCol > 0 Then
      If ComparaVariabile.Default.IsAscending Then
        Me.grdVariabili.ShowSortAt(SortFlags.Ascending, mSortingCol)
      Else
        Me.grdVariabili.ShowSortAt(SortFlags.Descending, mSortingCol)
      End If
    End If
  End Sub

  ''' <summary>
  ''' A value typed into an unbound cell is written to the device only while the driver runs and
  ''' writes are not disabled. The variable must also be writable, unless simulation is on.
  ''' Otherwise the input is dropped without any message. The write is logged first, then sent, then
  ''' the bindings are refreshed.
  ''' </summary>
  Private Sub grdVariabili_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles grdVariabili.SetUnboundValue
    If mLandadorApplication.DriverAvviato AndAlso Not mWriteDisabled Then

      Dim v As Variabile = CType(Me.grdVariabili.Rows(e.Row).DataSource, Variabile)
      If v.IsWritable OrElse Me.msStrumentiSimulation.Checked Then
        mLandadorApplication.Logger.WriteTrace( _
          v.Connessione.testoLog(TestiCommon.CmdWriteVar.FormatWith(v.Name, Converter.AllToString(e.Value))), True)
        v.WriteValue(e.Value)
        Me.bsVariabile.ResetBindings(False)
      End If
    End If
  End Sub

  Private Sub grdVariabili_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles grdVariabili.GetUnboundValue
    If e.Col = grdVariabiliCols.NuovoValore AndAlso mLandadorApplication.DriverAvviato AndAlso mWriteDisabled Then
      ' While writes are disabled, the NuovoValore cell shows the value kept in the cell's user data.
      Dim udata As Object = Me.grdVariabili.GetUserData(e.Row, e.Col)
      ' The user data is expected to hold an `InstantaneousValue`. An empty cell leaves `e.Value`
      ' unchanged.
      If udata IsNot Nothing Then e.Value = CType(udata, InstantaneousValue).ValueToString
    End If
  End Sub

  ''' <summary>
  ''' For `Time` and `S7DateTime` variables, the LastReadTime cell shows the variable's own value as
  ''' day/month/year and 24-hour time with milliseconds. Other types keep the grid's default text.
  ''' </summary>
  Private Sub grdVariabili_OwnerDrawCell(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs) Handles grdVariabili.OwnerDrawCell
    If e.Row >= Me.grdVariabili.Rows.Fixed Then
      If e.Col = grdVariabiliCols.LastReadTime Then
        Dim v As Variabile = CType(Me.grdVariabili.Rows(e.Row).DataSource, Variabile)
        If (v IsNot Nothing) Then
          Select Case v.TipoDati
            Case TipoValore.Time, TipoValore.S7DateTime
              e.Text = CType(v.Value, Date).ToString("dd/MM/yyyy HH:mm:ss.fff")
          End Select
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clears the flag that makes `VariablesUpdate` skip refreshes while a column is being dragged.
  ''' </summary>
  Private Sub grdVariabili_AfterResizeColumn(ByVal sender As Object, ByVal e As RowColEventArgs) Handles grdVariabili.AfterResizeColumn
    mIsColumnResizing = False
  End Sub

  Private Sub grdVariabili_BeforeResizeColumn(ByVal sender As Object, ByVal e As RowColEventArgs) Handles grdVariabili.BeforeResizeColumn
    mIsColumnResizing = True
  End Sub

#Region "Timer"
  ''' <summary>
  ''' Time of the last throttled refresh. Its default `Date.MinValue` lets the first call always
  ''' refresh.
  ''' </summary>
  Private mLastGridRefresh As Date
  ''' <summary>
  ''' Refreshes only when the given connection node, or one of its child area nodes, is selected,
  ''' and at most once every 400 ms. Example: calls at 0, 300 and 500 ms refresh at 0, skip at 300
  ''' (300 is not above 400) and refresh again at 500.
  ''' </summary>
  Public Sub VariablesUpdate(ByVal nodoConnessione As NodoConnessione)
    'Non faccio la update se sto ridimensionando una colonna
    If mIsColumnResizing Then Exit Sub

    Dim nodo As TreeNode = Me.TV.SelectedNode
    If nodo Is Nothing OrElse (nodo IsNot nodoConnessione AndAlso nodo.Parent IsNot nodoConnessione) Then Exit Sub

    Dim adesso As Date = Now
    If (adesso - mLastGridRefresh).TotalMilliseconds > 400 Then
      Me.bsVariabile.ResetBindings(False)

      Me.gridShowSort()
      mLastGridRefresh = adesso
    End If
  End Sub

  ''' <summary>
  ''' Opens the variable dialog for the row's variable, along with the tree node of the connection
  ''' that owns it.
  ''' </summary>
  Private Sub varPropertyFromRow(ByVal row As Integer)
    Dim var As Variabile = CType(Me.grdVariabili.Rows(row).DataSource, Variabile)
    Dim nodo As NodoConnessione = Me.GetNodoConnessione(var.Connessione)

    Me.showFrmVariabili(nodo, var)
  End Sub

  Private Sub connPropertyFromRow(ByVal row As Integer)
    Dim conn As Connessione = CType(Me.grdConnessioni.Rows(row).DataSource, Connessione)

    With New frmConnessioni(mLandadorApplication, Me.GetNodoConnessione(conn))
      .ShowDialog(Me)
    End With
  End Sub

  ''' <summary>
  ''' Uses the project's time and date format strings when settings are loaded, and otherwise the
  ''' system long-time and short-date formats.
  ''' </summary>
  Private Sub updateDataOra()
    If mLandadorApplication.Setting IsNot Nothing Then
      With mLandadorApplication.Setting.DateTimeFormat
        Me.slOra.Text = Now.ToString(.Time)
        Me.slData.Text = Now.ToString(.Date)
      End With
    Else
      Me.slOra.Text = Now.ToLongTimeString
      Me.slData.Text = Now.ToShortDateString
    End If
  End Sub

  ''' <summary>
  ''' In simulation mode the label alternates between its text and empty on each tick, so it blinks.
  ''' </summary>
  Private Sub Timer1Secondo_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1Secondo.Tick
    Me.updateDataOra()
    If msStrumentiSimulation.Checked Then

      If Me.slSimulation.Text.IsEmptyOrWhiteSpace Then
        Me.slSimulation.Text = "Simulation Mode"
      Else
        Me.slSimulation.Text = String.Empty
      End If
    Else
      Me.slSimulation.Text = String.Empty
    End If

    ' Device counters appear only while the driver runs and a connection node is selected. Area
    ' nodes, no selection and the stopped state all show the server panel instead.
    Me.pnlInfo.Visible = True
    If mLandadorApplication.DriverAvviato Then
      If Me.TV.SelectedNode IsNot Nothing AndAlso Me.IsNodoConnessione(Me.TV.SelectedNode) Then
        Me.pnlInfoDevice.Visible = True
        Me.pnlInfoServer.Visible = False
        With CType(Me.TV.SelectedNode, NodoConnessione).Connessione
          Me.lblReadRequests.Text = .CounterReadRequests.ToString
          Me.lblReadErrors.Text = .CounterReadErrors.ToString
          Me.lblWriteRequests.Text = .CounterWriteRequests.ToString
          Me.lblWriteErrors.Text = .CounterWriteErrors.ToString
        End With
      Else
        Me.pnlInfoDevice.Visible = False
        Me.pnlInfoServer.Visible = True
      End If
    Else
      Me.pnlInfoDevice.Visible = False
      Me.pnlInfoServer.Visible = True
    End If

    With mLandadorApplication
      ' The cast requires the application object to be a `LandadorApplicationOpc` at run time, or
      ' it throws.
      CType(mLandadorApplication, LandadorApplicationOpc).UpdateVariableTags()
      If .VariableUsedTags IsNot Nothing Then
        Me.lblUsedPoint.Text = .VariableUsedTags.Value.ToString
        Dim lic As Integer = CInt(.VariableLicenseTags.Value)
        ' A license count of `Integer.MaxValue` is shown as the unlimited-points text rather than
        ' as a number.
        If lic = Integer.MaxValue Then
          Me.lblLicensePoint.Text = TestiCommon.PuntiIllimitati
        Else
          Me.lblLicensePoint.Text = lic.ToString
        End If

        ' The client count shown is the sum of `ClientNumber` over all slaves.
        Dim tot As Integer = 0
        For i As Integer = 0 To .Progetto.Slaves.Count - 1
          tot += .Progetto.Slaves(i).ClientNumber
        Next
        Me.lblOpcClient.Text = tot.ToString
      End If
    End With
  End Sub
#End Region

  ''' <summary>
  ''' Keeps both sides of the splitter at their minimum sizes. The tab side is checked first, and
  ''' the tree's minimum is applied last, so it wins when the window is too narrow for both.
  ''' </summary>
  Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    If Me.TabControl.Width < Me.Splitter.MinExtra Then Me.Splitter.SplitPosition = Me.Width - Me.Splitter.MinExtra
    If Me.TV.Width < Me.Splitter.MinSize Then Me.Splitter.SplitPosition = Me.Splitter.MinSize
  End Sub

  ''' <summary>
  ''' The title is a space, the description, `mForCitect`, " - " and the file name, or the untitled
  ''' text when the name equals `NO_NAME`. An asterisk is appended while the project has unsaved
  ''' changes.
  ''' </summary>
  Public Sub SetText() Implements ILandadorFormMain.SetText
    Dim nome As String
    If mNomeFile = NO_NAME Then
      nome = TestiCommon.SenzaNome
    Else
      nome = mNomeFile
    End If

    Me.Text = " " & App.Descrizione & mForCitect & " - " & nome
    If mLandadorApplication.Modificato Then Me.Text &= "*"
  End Sub

#End Region

#Region "Menu e rendering"
  'carica le iconcine nel menu
  Private Sub loadMenuIcons(Optional ByVal update As Boolean = False)
    ' Makes every optional toolbar and Add menu item visible, and gives the tree its image list
    ' and default image key.
    Me.tsSep2.Visible = True
    Me.tsModbusSlave.Visible = True
    Me.tsMapping.Visible = True
    Me.msAddSep1.Visible = True
    Me.msAddModbusSlave.Visible = True
    Me.msAddMapping.Visible = True
    Me.tsSep3.Visible = True
    Me.tsDatabase.Visible = True
    Me.tsMappingDatabase.Visible = True
    Me.tsSep4.Visible = True
    Me.msAddSep2.Visible = True
    Me.msAddDatabase.Visible = True
    Me.msAddMappingDatabase.Visible = True

    Me.TV.ImageKey = "Disconnesso"
    Me.TV.ImageList = MyImageList1.ImageList

    '--------------------------------------------------------------------
    ' Menu generali
    '--------------------------------------------------------------------
    If update Then
      ' With update set, only the context-menu texts are copied again from their main-menu items;
      ' images and handlers are left alone.
      Me.cmElimina.Text = Me.msEditElimina.Text
      Me.cmProprietà.Text = Me.msEditProprietà.Text
      Me.cmConnessione.Text = Me.msAddConnessione.Text
      Me.cmVariabile.Text = Me.msAddVariabile.Text
      Me.cmTaglia.Text = Me.msEditTaglia.Text
      Me.cmCopia.Text = Me.msEditCopia.Text
      Me.cmIncolla.Text = Me.msEditIncolla.Text
    Else
      ' Copies text and image from each main-menu item and attaches that item's Click handler.
      ' Because `AddHandler` adds again on every call, this branch must run only once, or each
      ' command would fire repeatedly.
      With Me.cmTaglia
        .Text = Me.msEditTaglia.Text
        .Image = Me.msEditTaglia.Image
        AddHandler .Click, AddressOf Me.msEditTaglia_Click
      End With

      With Me.cmCopia
        .Text = Me.msEditCopia.Text
        .Image = Me.msEditCopia.Image
        AddHandler .Click, AddressOf Me.msEditCopia_Click
      End With

      With Me.cmIncolla
        .Text = Me.msEditIncolla.Text
        .Image = Me.msEditIncolla.Image
        AddHandler .Click, AddressOf Me.msEditIncolla_Click
      End With

      With Me.cmElimina
        .Text = Me.msEditElimina.Text
        .Image = Me.msEditElimina.Image
        AddHandler .Click, AddressOf Me.msEditElimina_Click
      End With

      With Me.cmProprietà
        .Text = Me.msEditProprietà.Text
        .Image = Me.msEditProprietà.Image
        AddHandler .Click, AddressOf Me.msEditProprietà_Click
      End With

      With Me.cmConnessione
        .Text = Me.msAddConnessione.Text
        .Image = Me.msAddConnessione.Image
        AddHandler .Click, AddressOf Me.msAddConnessione_Click
      End With

      With Me.cmVariabile
        .Text = Me.msAddVariabile.Text
        .Image = Me.msAddVariabile.Image
        AddHandler .Click, AddressOf Me.msAddVariabile_Click
      End With
    End If
  End Sub

  ''' <summary>
  ''' Applies the Office 2007 renderer and takes its toolstrip top colour as the common background
  ''' for the form, menu, status bar, tab pages and empty grid areas.
  ''' </summary>
  Private Sub rendering()
    Controlli.Renderer.Utils.SetManagerRenderer(Controlli.Renderer.Utils.RendererType.Office2007)
    Dim coloreSfondo As Color = (New Controlli.Renderer.Office2007Renderer).Toolstrip.BackgroundTop
    Dim mr As New Controlli.Renderer.Office2007Renderer()
    mr.AlterColor = False
    Me.ss.Renderer = mr

    Me.slOra.ForeColor = mr.OverrideColor
    Me.slData.ForeColor = mr.OverrideColor
    Me.slVer.ForeColor = mr.OverrideColor

    ' Splitter colours are darker shades of that background; the border colour is the one applied
    ' to the splitter.
    Dim backSplitter As Color = Controlli.Drawing.Colors.DarkColor(coloreSfondo, 15)
    Dim borderSplitter As Color = Controlli.Drawing.Colors.DarkColor(coloreSfondo, 30)

    Me.Splitter.BackColor = borderSplitter
    Me.grdConnessioni.Styles.EmptyArea.BackColor = coloreSfondo
    Me.grdVariabili.Styles.EmptyArea.BackColor = coloreSfondo
    Me.BackColor = coloreSfondo
    Me.mnuStrip.BackColor = coloreSfondo
    Me.ss.BackColor = coloreSfondo
    For Each item As TabPage In Me.TabControl.TabPages
      item.BackColor = coloreSfondo
    Next

    ' The selected tab is coloured to match the log control's header.
    LogControl.HeaderBackColor = Controlli.ListViewEx.DefaultHeaderBackColor
    TabControl.SelectedTabColor = LogControl.HeaderBackColor
  End Sub

#End Region

End Class
End Namespace
