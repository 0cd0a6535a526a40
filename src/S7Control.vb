' Shows a tree of connections beside a grid of the selected connection's variables, and lets the
' user drag selected grid rows out as a List(Of Variabile). UpdateTV rebuilds the tree and selects
' a node, AfterSelect stores that node's connection, and toFrm filters its variables by the export
' type into a list bound to the grid. The tree's mouse handlers cancel expand or collapse on
' double click. The three grid handlers share mCheckingDrag and mPtDown, which delay selection
' changes on an already-selected row until it is clear whether the user is dragging.
Imports System.Windows.Forms.ToolStripManager
Imports Landador.Controlli
Imports Landador.Driver

Public Class S7Control

    ''' <summary>
    ''' Connection of the selected tree node; Nothing when the selection is not a NodoConnessione,
    ''' and toFrm then clears the grid.
    ''' </summary>
    Private mConnessione As Connessione = Nothing
    ''' <summary>
    ''' Click count of the last tree mouse-down; a value of 2 cancels the next expand or collapse
    ''' once.
    ''' </summary>
    Private mClicks As Integer
    ''' <summary>
    ''' True from a left press on an already-selected grid row until dragging starts or the mouse is
    ''' released.
    ''' </summary>
    Private mCheckingDrag As Boolean = False
    Private mPtDown As Point = Point.Empty
    ''' <summary>
    ''' The same list instance is cleared and refilled by toFrm and stays bound to bsVariabile.
    ''' </summary>
    Private mVariabiliValide As New List(Of Variabile)
    Private mTipoEsportazione As TipoEsportazione = TipoEsportazione.ToModbus

    ''' <summary>
    ''' Grid column indexes, which must match the grid's column order; Bit and Scaling get no
    ''' caption from setGridCaptionName.
    ''' </summary>
    Private Enum grdCols
        Name = 0
        Tipo = 1
        Indirizzo = 2
        TipoDati = 3
        Bit = 4
        Scaling = 5
        Description = 6
    End Enum

    ''' <summary>
    ''' Redirects to the tree view, so a menu assigned to this control appears only over the tree.
    ''' </summary>
    Public Overrides Property ContextMenuStrip() As ContextMenuStrip
        Get
            Return Me.TV.ContextMenuStrip
        End Get
        Set(ByVal value As ContextMenuStrip)
            Me.TV.ContextMenuStrip = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Connessione() As Connessione
        Get
            Return mConnessione
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property SplitPosizion() As Integer
        Get
            Return Me.VSplitter.SplitPosition
        End Get
        Set(ByVal value As Integer)
            VSplitter.SplitPosition = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property GrdColumnsWidth() As List(Of Integer)
        Get
            Dim vret As New List(Of Integer)
            For i As Integer = 0 To Me.grd.Cols.Count - 1
                vret.Add(Me.grd.Cols(i).Width)
            Next
            Return vret
        End Get
        Set(ByVal value As List(Of Integer))
            ' Only as many widths as both lists have are applied: with 7 columns and 5 widths, the
            ' first 5 columns change and the rest keep their width.
            For i As Integer = 0 To Math.Min(Me.grd.Cols.Count, value.Count) - 1
                Me.grd.Cols(i).Width = value(i)
            Next
        End Set
    End Property

    Public Property TipoEsportazione() As TipoEsportazione
        Get
            Return mTipoEsportazione
        End Get
        Set(ByVal value As TipoEsportazione)
            mTipoEsportazione = value
        End Set
    End Property

    Private Sub setGridCaptionName()
        With Me.grd
            .Cols(grdCols.Name).Caption = Risorse.TestiComuni.Nome
            .Cols(grdCols.Tipo).Caption = Risorse.TestiComuni.Tipo
            .Cols(grdCols.Indirizzo).Caption = Risorse.TestiComuni.Indirizzo
            .Cols(grdCols.TipoDati).Caption = Risorse.TestiComuni.TipoDato
            .Cols(grdCols.Description).Caption = Risorse.TestiComuni.Descrizione
        End With
    End Sub

    ''' <summary>
    ''' After expanding, selects the first child of the first connection node, or that node itself
    ''' if it has no children. Setting SelectedNode raises AfterSelect, which loads the grid.
    ''' </summary>
    Public Sub UpdateTV(ByVal connessioni As Connessioni)
        setGridCaptionName()

        ' Redrawing is suspended while the nodes are cleared and added.
        Me.TV.BeginUpdate()
        Me.TV.Nodes.Clear()

        For Each conn As Connessione In connessioni
            Dim nodoConn As System.Windows.Forms.TreeNode
            nodoConn = New Finestre.NodoConnessione(conn)
            Me.TV.Nodes.Add(nodoConn)
        Next

        Me.TV.EndUpdate()
        Me.TV.ExpandAll()
        If (Me.TV.Nodes.Count > 0) Then
            If (Me.TV.Nodes(0).Nodes.Count = 0) Then
                Me.TV.SelectedNode = Me.TV.Nodes(0)
            Else
                Me.TV.SelectedNode = Me.TV.Nodes(0).Nodes(0)
            End If
        End If
    End Sub

    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        Dim nodoConn As System.Windows.Forms.TreeNode = Me.TV.SelectedNode

        ' Reset first, so a node that is not a connection leaves the grid empty.
        mConnessione = Nothing
        If (nodoConn IsNot Nothing) AndAlso (TypeOf nodoConn Is Finestre.NodoConnessione) Then
            mConnessione = DirectCast(nodoConn, Finestre.NodoConnessione).Connessione
        End If
        Me.toFrm()
    End Sub

    Private Sub toFrm()
        If (mConnessione Is Nothing) Then
            bsVariabile.DataSource = Nothing
            Exit Sub
        End If

        mVariabiliValide.Clear()

        For Each var As Variabile In mConnessione.Variabili
            Select Case mTipoEsportazione
                ' For Modbus every TipoDati except TYPE_TIME to TYPE_ARRAY_BYTE inclusive is kept. For
                ' the database only the listed types are kept. Any other export type adds nothing.
                Case TipoEsportazione.ToModbus
                    Select Case var.TipoDati
                        ' Empty case: this relies on the enum's numeric order, so every type whose
                        ' value lies between TYPE_TIME and TYPE_ARRAY_BYTE inclusive is dropped.
                        Case ProtocolDataType.TYPE_TIME To ProtocolDataType.TYPE_ARRAY_BYTE
                        Case Else
                            mVariabiliValide.Add(var)
                    End Select

                Case TipoEsportazione.ToDatabase
                    Select Case var.TipoDati
                        Case ProtocolDataType.TYPE_BOOL, ProtocolDataType.TYPE_BYTE, ProtocolDataType.TYPE_INT,
                             ProtocolDataType.TYPE_DINT, ProtocolDataType.TYPE_REAL, ProtocolDataType.TYPE_STRING,
                             ProtocolDataType.TYPE_DATE_AND_TIME, ProtocolDataType.TYPE_LINT, ProtocolDataType.TYPE_LREAL
                            mVariabiliValide.Add(var)
                    End Select

            End Select
        Next
        ' ResetBindings is needed because the list instance never changes, so reassigning it alone
        ' would not tell the grid that its contents changed.
        bsVariabile.DataSource = mVariabiliValide
        Me.bsVariabile.ResetBindings(False)
    End Sub

    Private Sub TV_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.DoubleClick

    End Sub

    ''' <summary>
    ''' Records the click count for the expand and collapse handlers. A right click selects the node
    ''' under the pointer, so the context menu acts on that node.
    ''' </summary>
    Private Sub tv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TV.MouseDown
        mClicks = e.Clicks

        Me.ActiveControl = Me.TV

        If (Me.TV.Nodes.Count = 0) OrElse (e.Button <> Windows.Forms.MouseButtons.Right) Then Exit Sub

        'Gestione evento RIGHT CLICK
        Dim pt As New Point
        Dim nodoSel As System.Windows.Forms.TreeNode

        pt.X = e.X
        pt.Y = e.Y
        nodoSel = TV.GetNodeAt(pt)
        If (nodoSel IsNot Nothing) Then                                         'Se il nodo è ancora valido
            TV.SelectedNode = nodoSel                                           'Setta il nodoselezionato dell'utente, che verrà utilizzato successivamente   
        End If

    End Sub

    Private Sub tv_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeCollapse
        ' The count is reset so that only the first collapse after a double click is cancelled.
        If (mClicks = 2) Then
            mClicks = 0
            e.Cancel = True
        End If
    End Sub

    Private Sub tv_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeExpand
        If (mClicks = 2) Then
            mClicks = 0
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' A left press on an already-selected row is cancelled so the multi-selection survives for a
    ''' possible drag. mCheckingDrag copies e.Cancel, so any other press clears it.
    ''' </summary>
    Private Sub grd_BeforeMouseDown(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grd.BeforeMouseDown
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            Dim row As Integer = Me.grd.MouseRow
            If (row > -1) AndAlso (Me.grd.Rows(row).Selected) Then
                mPtDown = New Point(e.X, e.Y)
                e.Cancel = True
            End If
        End If
        mCheckingDrag = e.Cancel
    End Sub

    Private Sub grd_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grd.MouseMove
        If (mCheckingDrag) Then
            ' Dragging starts once X plus Y movement exceeds 5 pixels. For example, 3 right and 3
            ' down gives 6. The flag is cleared first (Mono's drag loop raises MouseMove again), so
            ' no second drag starts and MouseUp does not change the selection.
            If (Math.Abs(mPtDown.X - e.X) + Math.Abs(mPtDown.Y - e.Y)) > 5 Then
                Dim l As New List(Of Variabile)

                For Each r As C1.Win.C1FlexGrid.Row In Me.grd.Rows.Selected
                    ' Each selected row's DataSource is the bound Variabile, and these objects
                    ' form the drag payload.
                    l.Add(DirectCast(r.DataSource, Variabile))
                Next
                mCheckingDrag = False
                Me.DoDragDrop(l, DragDropEffects.Move)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The mouse was released without dragging, so the selection change cancelled at press is
    ''' applied now. With Shift or Ctrl held the row's selection is toggled; otherwise the row
    ''' becomes the current row.
    ''' </summary>
    Private Sub grd_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grd.MouseUp
        If (mCheckingDrag) Then
            'MouseDown on SELECTED row
            Dim row As Integer = Me.grd.MouseRow
            Dim ksm As Keys = Control.ModifierKeys
            If (ksm And (Keys.Shift Or Keys.Control)) Then
                Me.grd.Rows(row).Selected = Not Me.grd.Rows(row).Selected
            Else
                Me.grd.Row = row
            End If

            mCheckingDrag = False
        End If
    End Sub

    Private Sub ctl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Me.DesignMode) Then Exit Sub                            'Do not execute code below at design time

        ' Header row 0 is made 20 percent taller; for example, 20 pixels becomes 24.
        Dim height As Integer = CInt(Me.grd.Rows(0).HeightDisplay * 1.2)
        Me.grd.Rows(0).HeightDisplay = height

        Rendering()

    End Sub

    Private Sub rendering()
        ' Requires the tool strip renderer to be an Office2007Renderer, since the cast fails
        ' otherwise. The splitter takes a colour 30 darker than the tool strip background.
        Dim bc As Color = DirectCast(ToolStripManager.Renderer, Controlli.Renderer.Office2007Renderer).Toolstrip.BackgroundTop
        Dim c As Color = Controlli.Drawing.Colors.DarkColor(bc, 15)
        Dim c1 As Color = Controlli.Drawing.Colors.DarkColor(bc, 30)

        Me.VSplitter.BackColor = c1
        Me.grd.Styles.EmptyArea.BackColor = bc
    End Sub

End Class
