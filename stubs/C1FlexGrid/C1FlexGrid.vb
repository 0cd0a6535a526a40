' Stand-in for the commercial ComponentOne grid (C1.Win.C1FlexGrid), which is not served here.
' A DataGridView with the members the program calls. Grid row 0 is the header (Rows.Fixed = 1),
' grid row r >= 1 is the bound list item r - 1; there is no fixed column, Cols(0) is the first
' data column. Columns come from ColumnInfo, in this stand-in's own format:
'   columns separated by "|", each "Name;Caption;DataField;Width;Visible"
'   (empty DataField = unbound column, empty Width = default, Visible "True"/"False", empty = True).
' StyleInfo: styles separated by "|", each "StyleName:BackColor=<color name or #RRGGBB>".
Imports System.ComponentModel
Imports System.Data

Namespace C1.Win.C1FlexGrid

    Public Class C1FlexGrid
        Inherits DataGridView

        Private ReadOnly mCols As New ColumnCollection
        Private ReadOnly mRows As RowCollection
        Private ReadOnly mStyles As CellStyleCollection
        Private mAllowEditing As Boolean = True
        Private mCol As Integer
        Private mRowSel As Integer = -1
        ' Unbound cell values, user data, row styles and the selection go by the row's bound item
        ' (Chiave), so they follow it through sorts and refreshes of the same list.
        Private ReadOnly mUnbound As New Dictionary(Of Tuple(Of Object, Integer), Object)
        Private ReadOnly mUserData As New Dictionary(Of Tuple(Of Object, Integer), Object)
        Friend ReadOnly StiliRighe As New Dictionary(Of Object, CellStyle)
        Private mLista As Object
        Private mOldRange As New CellRange(-1, -1)
        Private mSortCol As Integer = -1
        Private mSortOrder As SortFlags
        Private mResizing As Boolean
        Private mClick As Boolean
        Private mAdattando As Boolean
        Private mBs As BindingSource
        Private mSelezione As HashSet(Of Object)
        Private mSelCambiata As Boolean
        Private mSenzaCella As Boolean
        Private mTestoEdit As String

        Public Event AfterEdit As EventHandler(Of RowColEventArgs)
        Public Event BeforeMouseDown As EventHandler(Of BeforeMouseDownEventArgs)
        Public Event BeforeDoubleClick As EventHandler(Of BeforeMouseDownEventArgs)
        Public Event BeforeSort As EventHandler(Of SortColEventArgs)
        Public Event AfterSort As EventHandler(Of SortColEventArgs)
        Public Event GetUnboundValue As EventHandler(Of UnboundValueEventArgs)
        Public Event SetUnboundValue As EventHandler(Of UnboundValueEventArgs)
        Public Event OwnerDrawCell As EventHandler(Of OwnerDrawCellEventArgs)
        Public Event BeforeResizeColumn As EventHandler(Of RowColEventArgs)
        Public Event AfterResizeColumn As EventHandler(Of RowColEventArgs)
        Public Event AfterSelChange As EventHandler(Of RangeEventArgs)
        ''' <summary>Raised once the grid has moved the cursor, so handlers read the clicked Row.</summary>
        Public Shadows Event MouseDown As MouseEventHandler

        Public Sub New()
            AutoGenerateColumns = False
            VirtualMode = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
            MultiSelect = True
            MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
            BackgroundColor = SystemColors.Window
            mRows = New RowCollection(Me)
            mStyles = New CellStyleCollection(Me)
            AddHandler Application.Idle, AddressOf inAttesa
        End Sub

#Region "Properties"
        ''' <summary>
        ''' These settings are only stored and nothing in this stub reads them, while C1FlexGrid
        ''' uses them for dragging, dropping, stretching the last column, the focus rectangle, the
        ''' Enter and Tab keys and the visual style.
        ''' </summary>
        Public Property AllowDragging As AllowDraggingEnum
        Public Property AllowSorting As AllowSortingEnum
        Public Property DrawMode As DrawModeEnum
        Public Property DropMode As DropModeEnum
        Public Property ExtendLastCol As Boolean
        Public Property FocusRect As FocusRectEnum
        Public Property KeyActionEnter As KeyActionEnum
        Public Property KeyActionTab As KeyActionEnum
        Public Property VisualStyle As VisualStyle
        ''' <summary>Every mode selects whole rows, several at a time.</summary>
        Public Shadows Property SelectionMode As SelectionModeEnum
        Public ReadOnly Property Tree As New GridTree

        Public Shadows Property BorderStyle As Util.BaseControls.BorderStyleEnum
            Get
                Return CType(MyBase.BorderStyle, Util.BaseControls.BorderStyleEnum)
            End Get
            Set(value As Util.BaseControls.BorderStyleEnum)
                MyBase.BorderStyle = CType(value, BorderStyle)
            End Set
        End Property

        Public Property AllowEditing As Boolean
            Get
                Return mAllowEditing
            End Get
            Set(value As Boolean)
                mAllowEditing = value
                AggiornaReadOnly()
            End Set
        End Property

        Public ReadOnly Property Cols As ColumnCollection
            Get
                Return mCols
            End Get
        End Property

        Public Shadows ReadOnly Property Rows As RowCollection
            Get
                Return mRows
            End Get
        End Property

        Friend ReadOnly Property DgvRows As DataGridViewRowCollection
            Get
                Return MyBase.Rows
            End Get
        End Property

        Public ReadOnly Property Styles As CellStyleCollection
            Get
                Return mStyles
            End Get
        End Property

        ''' <summary>
        ''' Write-only in this stub, while C1FlexGrid's ColumnInfo can also be read back.
        ''' </summary>
        Public WriteOnly Property ColumnInfo As String
            Set(value As String)
                Columns.Clear()
                mCols.Lista.Clear()
                For Each s As String In If(value, "").Split("|"c)
                    If s.Trim() = "" Then Continue For
                    Dim p() As String = (s & ";;;;").Split(";"c)
                    Dim dc As New DataGridViewTextBoxColumn With {.Name = p(0).Trim(), .HeaderText = p(1), .DataPropertyName = p(2).Trim(),
                        .Visible = Not p(4).Trim().Equals("False", StringComparison.OrdinalIgnoreCase), .SortMode = DataGridViewColumnSortMode.Programmatic}
                    If p(3).Trim() <> "" Then dc.Width = CInt(p(3))
                    Columns.Add(dc)
                    mCols.Lista.Add(New Column(Me, dc))
                Next
                adattaColonne()
                AggiornaReadOnly()
            End Set
        End Property

        Public WriteOnly Property StyleInfo As String
            Set(value As String)
                For Each s As String In If(value, "").Split("|"c)
                    Dim i As Integer = s.IndexOf(":"c)
                    If i < 0 Then Continue For
                    Dim nome As String = s.Substring(0, i).Trim()
                    Dim st As CellStyle = If(mStyles(nome), mStyles.Add(nome, mStyles("Normal")))
                    ' Only BackColor is read; any other element, such as ForeColor or Font, is
                    ' ignored, unlike C1FlexGrid, whose StyleInfo sets them too.
                    For Each kv As String In s.Substring(i + 1).Split(";"c)
                        Dim p() As String = kv.Split("="c)
                        If p.Length = 2 AndAlso p(0).Trim().Equals("BackColor", StringComparison.OrdinalIgnoreCase) Then st.BackColor = ColorTranslator.FromHtml(p(1).Trim())
                    Next
                Next
            End Set
        End Property
#End Region

#Region "Cursor and selection"
        ''' <summary>Current grid row (>= 1), -1 when there is none. Setting it selects that row only.</summary>
        Public Property Row As Integer
            Get
                Return If(CurrentCell Is Nothing, -1, CurrentCell.RowIndex + 1)
            End Get
            Set(value As Integer)
                If value < 1 OrElse value > MyBase.Rows.Count Then Return
                Dim c As Integer = colonnaVisibile(mCol)
                If c < 0 Then Return
                ClearSelection()
                CurrentCell = MyBase.Rows(value - 1).Cells(c)
                MyBase.Rows(value - 1).Selected = True
                mRowSel = value
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return If(CurrentCell Is Nothing, mCol, CurrentCell.ColumnIndex)
            End Get
            Set(value As Integer)
                ' Setting Col only records the column for the next Row set or list refresh and
                ' does not move the current cell, unlike C1FlexGrid, where it moves the cursor.
                mCol = value
            End Set
        End Property

        ''' <summary>The other end of the selected range: setting it selects rows Row..RowSel.</summary>
        Public Property RowSel As Integer
            Get
                Return If(mRowSel < 1, Row, mRowSel)
            End Get
            Set(value As Integer)
                If Row < 1 OrElse value < 1 OrElse value > MyBase.Rows.Count Then Return
                mRowSel = value
                ClearSelection()
                For i As Integer = Math.Min(Row, value) To Math.Max(Row, value)
                    MyBase.Rows(i - 1).Selected = True
                Next
            End Set
        End Property

        ''' <summary>From the first to the last selected row; else the current row.</summary>
        Public ReadOnly Property Selection As CellRange
            Get
                Dim sel = (From r As DataGridViewRow In MyBase.Rows Where r.Selected Select r.Index + 1).ToList()
                If sel.Count = 0 Then Return New CellRange(Row, Row)
                Return New CellRange(sel.Min(), sel.Max())
            End Get
        End Property

        Public Function IsCellSelected(row As Integer, col As Integer) As Boolean
            Return row >= 1 AndAlso row <= MyBase.Rows.Count AndAlso (MyBase.Rows(row - 1).Selected OrElse MyBase.Rows(row - 1).Cells(col).Selected)
        End Function

        ''' <summary>Grid row under the mouse, -1 when none.</summary>
        Public ReadOnly Property MouseRow As Integer
            Get
                Dim p As Point = PointToClient(MousePosition)
                Return HitTest(p.X, p.Y).Row
            End Get
        End Property

        Public Shadows Function HitTest(x As Integer, y As Integer) As Global.C1.Win.C1FlexGrid.HitTestInfo
            Dim h As DataGridView.HitTestInfo = MyBase.HitTest(x, y)
            Select Case h.Type
                Case DataGridViewHitTestType.Cell
                    Return New Global.C1.Win.C1FlexGrid.HitTestInfo(h.RowIndex + 1, h.ColumnIndex, HitTestTypeEnum.Cell)
                Case DataGridViewHitTestType.ColumnHeader
                    Return New Global.C1.Win.C1FlexGrid.HitTestInfo(0, h.ColumnIndex, HitTestTypeEnum.ColumnHeader)
            End Select
            Return New Global.C1.Win.C1FlexGrid.HitTestInfo(-1, -1, HitTestTypeEnum.None)
        End Function

        Private Function colonnaVisibile(c As Integer) As Integer
            If c >= 0 AndAlso c < Columns.Count AndAlso Columns(c).Visible Then Return c
            Dim v As DataGridViewColumn = Columns.GetFirstColumn(DataGridViewElementStates.Visible)
            Return If(v Is Nothing, -1, v.Index)
        End Function

        ''' <summary>
        ''' The column the user moved to is kept in mCol. A list refresh makes Mono's DataGridView drop
        ''' the current cell and put it back on column 0: that move is not the user's and is skipped.
        ''' </summary>
        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If CurrentCell IsNot Nothing AndAlso Not mSenzaCella Then mCol = CurrentCell.ColumnIndex
            mSenzaCella = CurrentCell Is Nothing
        End Sub

        Protected Overrides Sub OnSelectionChanged(e As EventArgs)
            MyBase.OnSelectionChanged(e)
            Dim n As CellRange = Selection
            RaiseEvent AfterSelChange(Me, New RangeEventArgs(mOldRange, n))
            mOldRange = n
            mSelCambiata = True
        End Sub
#End Region

#Region "Cell data"
        Public Sub SetData(row As Integer, col As Integer, value As Object)
            If mCols(col).IsUnbound Then
                mUnbound(Tuple.Create(Chiave(row), col)) = value
                RaiseEvent SetUnboundValue(Me, New UnboundValueEventArgs(row, col, value))
                InvalidateCell(col, row - 1)
            Else
                MyBase.Rows(row - 1).Cells(col).Value = value
            End If
        End Sub

        ''' <summary>The bound item of grid row r (a DataRowView by its DataRow), else r itself.</summary>
        Friend Function Chiave(r As Integer) As Object
            Dim it As Object = MyBase.Rows(r - 1).DataBoundItem
            Return If(TypeOf it Is DataRowView, CType(it, DataRowView).Row, If(it, r))
        End Function

        Public Function GetUserData(row As Integer, col As Integer) As Object
            Dim v As Object = Nothing
            mUserData.TryGetValue(Tuple.Create(Chiave(row), col), v)
            Return v
        End Function

        Public Sub SetUserData(row As Integer, col As Integer, value As Object)
            mUserData(Tuple.Create(Chiave(row), col)) = value
        End Sub

        Protected Overrides Sub OnCellValueNeeded(e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            If e.ColumnIndex >= mCols.Count OrElse Not mCols(e.ColumnIndex).IsUnbound Then Return
            Dim v As Object = Nothing
            mUnbound.TryGetValue(Tuple.Create(Chiave(e.RowIndex + 1), e.ColumnIndex), v)
            Dim a As New UnboundValueEventArgs(e.RowIndex + 1, e.ColumnIndex, v)
            RaiseEvent GetUnboundValue(Me, a)
            e.Value = a.Value
        End Sub

        Protected Overrides Sub OnCellValuePushed(e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValuePushed(e)
            If e.ColumnIndex >= mCols.Count OrElse Not mCols(e.ColumnIndex).IsUnbound OrElse mTestoEdit IsNot Nothing Then Return
            mUnbound(Tuple.Create(Chiave(e.RowIndex + 1), e.ColumnIndex)) = e.Value
            ' SetUnboundValue follows once the grid is done with the key or click that ended the edit
            ' (its handler may refresh the list, which Mono's DataGridView cannot take midway).
            Dim a As New UnboundValueEventArgs(e.RowIndex + 1, e.ColumnIndex, e.Value)
            BeginInvoke(New MethodInvoker(Sub() RaiseEvent SetUnboundValue(Me, a)))
        End Sub

        ''' <summary>Grid AllowEditing and column AllowEditing together make a column read-only.</summary>
        Friend Sub AggiornaReadOnly()
            For Each c As Column In mCols.Lista
                c.C.ReadOnly = Not (mAllowEditing AndAlso c.AllowEditing)
            Next
        End Sub

        ''' <summary>
        ''' Once the bound item type is known, a Boolean field gets a check box column.
        ''' </summary>
        Private Sub adattaColonne()
            If mAdattando OrElse DataSource Is Nothing Then Return
            mAdattando = True
            Try
                Dim props As PropertyDescriptorCollection = ListBindingHelper.GetListItemProperties(DataSource)
                For i As Integer = 0 To mCols.Count - 1
                    Dim c As Column = mCols(i)
                    Dim p As PropertyDescriptor = If(c.IsUnbound, Nothing, props.Find(c.C.DataPropertyName, True))
                    If p Is Nothing OrElse p.PropertyType IsNot GetType(Boolean) OrElse TypeOf c.C Is DataGridViewCheckBoxColumn Then Continue For
                    Dim n As New DataGridViewCheckBoxColumn With {.Name = c.C.Name, .HeaderText = c.C.HeaderText, .DataPropertyName = c.C.DataPropertyName,
                        .Width = c.C.Width, .Visible = c.C.Visible, .DefaultCellStyle = c.C.DefaultCellStyle, .SortMode = DataGridViewColumnSortMode.Programmatic}
                    Columns.RemoveAt(i)
                    Columns.Insert(i, n)
                    c.C = n
                Next
                AggiornaReadOnly()
            Finally
                mAdattando = False
            End Try
        End Sub

        Private ReadOnly Property lista As Object
            Get
                Return If(TypeOf DataSource Is BindingSource, CType(DataSource, BindingSource).List, DataSource)
            End Get
        End Property

        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            If mBs IsNot Nothing Then
                RemoveHandler mBs.ListChanged, AddressOf listaCambiata
                RemoveHandler mBs.CurrencyManager.MetaDataChanged, AddressOf nuoviMetadati
                RemoveHandler mBs.CurrencyManager.ItemChanged, AddressOf primaDelRicarico
            End If
            mBs = TryCast(DataSource, BindingSource)
            If mBs IsNot Nothing Then
                AddHandler mBs.ListChanged, AddressOf listaCambiata
                AddHandler mBs.CurrencyManager.MetaDataChanged, AddressOf nuoviMetadati
                AddHandler mBs.CurrencyManager.ItemChanged, AddressOf primaDelRicarico
            End If
            MyBase.OnDataSourceChanged(e)
            listaCambiata(Me, New ListChangedEventArgs(ListChangedType.Reset, -1))
        End Sub

        ''' <summary>
        ''' A new list comes in: Mono's DataGridView would rebuild the rows at the old position and
        ''' throw when the list is shorter, so the position goes back to the first row first.
        ''' </summary>
        Private Sub nuoviMetadati(sender As Object, e As EventArgs)
            If mBs.Position >= mBs.Count Then mBs.CurrencyManager.Refresh()
        End Sub

        ''' <summary>
        ''' A refresh comes: Mono's DataGridView will rebuild the rows and end the edit, so the text being
        ''' edited is kept (and not written) and edited again once the rows are back.
        ''' </summary>
        Private Sub primaDelRicarico(sender As Object, e As ItemChangedEventArgs)
            If e.Index = -1 AndAlso IsCurrentCellInEditMode AndAlso EditingControl IsNot Nothing Then mTestoEdit = EditingControl.Text
        End Sub

        ''' <summary>
        ''' Runs after the DataGridView has taken the change. A refresh of the same list keeps the
        ''' selected rows, the unbound values and the user data; another list drops them.
        ''' </summary>
        Private Sub listaCambiata(sender As Object, e As ListChangedEventArgs)
            If e.ListChangedType <> ListChangedType.Reset AndAlso e.ListChangedType <> ListChangedType.PropertyDescriptorChanged Then Return
            adattaColonne()
            If lista Is mLista AndAlso CurrentCell IsNot Nothing AndAlso CurrentCell.ColumnIndex <> colonnaVisibile(mCol) Then CurrentCell = MyBase.Rows(CurrentCell.RowIndex).Cells(colonnaVisibile(mCol))
            If lista IsNot mLista Then
                mUnbound.Clear()
                mUserData.Clear()
                StiliRighe.Clear()
                mLista = lista
                mSelezione = Nothing
            ElseIf mSelezione IsNot Nothing Then
                For Each r As DataGridViewRow In MyBase.Rows
                    r.Selected = mSelezione.Contains(Chiave(r.Index + 1))
                Next
            End If
            Dim testo As String = mTestoEdit
            mTestoEdit = Nothing
            If testo IsNot Nothing AndAlso lista Is mLista AndAlso CurrentCell IsNot Nothing AndAlso BeginEdit(False) Then
                EditingControl.Text = testo
                CType(EditingControl, TextBox).SelectionStart = testo.Length
            End If
        End Sub

        ''' <summary>The selection as it stands when the window is idle, which a refresh restores.</summary>
        Private Sub inAttesa(sender As Object, e As EventArgs)
            If Not mSelCambiata Then Return
            mSelCambiata = False
            mSelezione = New HashSet(Of Object)(From r As DataGridViewRow In MyBase.Rows Where r.Selected Select Chiave(r.Index + 1))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler Application.Idle, AddressOf inAttesa
            MyBase.Dispose(disposing)
        End Sub
#End Region

#Region "Drawing"
        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim st As CellStyle = Nothing
            If e.RowIndex >= 0 AndAlso StiliRighe.TryGetValue(Chiave(e.RowIndex + 1), st) Then e.CellStyle.BackColor = st.BackColor
            If DrawMode <> DrawModeEnum.OwnerDraw OrElse e.RowIndex < 0 OrElse TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then Return
            ' OwnerDrawCell is raised while the cell is formatted and only a replacement text is
            ' taken back, unlike C1FlexGrid, whose handler gets the cell's Graphics and bounds to
            ' paint it.
            Dim a As New OwnerDrawCellEventArgs(e.RowIndex + 1, e.ColumnIndex, Convert.ToString(e.Value))
            RaiseEvent OwnerDrawCell(Me, a)
            If a.TextSet Then
                e.Value = a.Text
                e.FormattingApplied = True
            End If
        End Sub

        ''' <summary>A column with an ImageMap shows the image mapped to the cell value.</summary>
        Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.ColumnIndex >= mCols.Count Then Return
            Dim c As Column = mCols(e.ColumnIndex)
            If c.ImageMap Is Nothing OrElse e.Value Is Nothing OrElse Not c.ImageMap.Contains(e.Value) Then Return
            Dim img As Image = TryCast(c.ImageMap(e.Value), Image)
            e.PaintBackground(e.ClipBounds, True)
            If c.ImageAndText Then e.PaintContent(e.ClipBounds)
            If img IsNot Nothing Then
                Dim x As Integer = If(c.ImageAlign = ImageAlignEnum.CenterCenter, e.CellBounds.X + (e.CellBounds.Width - img.Width) \ 2, e.CellBounds.X + 2)
                e.Graphics.DrawImage(img, x, e.CellBounds.Y + (e.CellBounds.Height - img.Height) \ 2, img.Width, img.Height)
            End If
            e.Handled = True
        End Sub

        Public Sub ShowSortAt(order As SortFlags, col As Integer)
            For Each c As DataGridViewColumn In Columns
                c.HeaderCell.SortGlyphDirection = If(c.Index <> col, SortOrder.None, If(order = SortFlags.Descending, SortOrder.Descending, SortOrder.Ascending))
            Next
        End Sub
#End Region

#Region "Mouse, editing, sorting"
        Private Function suBordoColonna(x As Integer, y As Integer) As Integer
            Dim h As DataGridView.HitTestInfo = MyBase.HitTest(x, y)
            If h.Type <> DataGridViewHitTestType.ColumnHeader Then Return -1
            Dim r As Rectangle = GetColumnDisplayRectangle(h.ColumnIndex, False)
            Return If(r.Right - x <= 4 OrElse x - r.Left <= 4, h.ColumnIndex, -1)
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim a As New BeforeMouseDownEventArgs(e)
            RaiseEvent BeforeMouseDown(Me, a)
            If a.Cancel Then Return
            Dim c As Integer = suBordoColonna(e.X, e.Y)
            If c >= 0 AndAlso e.Button = MouseButtons.Left Then
                mResizing = True
                RaiseEvent BeforeResizeColumn(Me, New RowColEventArgs(c))
            End If
            mClick = True
            Dim h As DataGridView.HitTestInfo = MyBase.HitTest(e.X, e.Y)
            If e.Button = MouseButtons.Right Then
                ' A right click leaves the selection as it is.
                RaiseEvent MouseDown(Me, e)
                Return
            ElseIf e.Button = MouseButtons.Left AndAlso (ModifierKeys And Keys.Control) = Keys.Control AndAlso h.Type = DataGridViewHitTestType.Cell Then
                ' Ctrl+click toggles the row and keeps the others (Mono's DataGridView drops them).
                Dim sel As List(Of DataGridViewRow) = (From r As DataGridViewRow In MyBase.Rows Where r.Selected).ToList()
                CurrentCell = MyBase.Rows(h.RowIndex).Cells(h.ColumnIndex)
                For Each r As DataGridViewRow In MyBase.Rows
                    r.Selected = sel.Contains(r) Xor r.Index = h.RowIndex
                Next
                RaiseEvent MouseDown(Me, e)
                Return
            End If
            MyBase.OnMouseDown(e)
            RaiseEvent MouseDown(Me, e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            mClick = False
            If mResizing Then
                mResizing = False
                RaiseEvent AfterResizeColumn(Me, New RowColEventArgs(Col))
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            Dim a As New BeforeMouseDownEventArgs(e)
            RaiseEvent BeforeDoubleClick(Me, a)
            If Not a.Cancel Then MyBase.OnMouseDoubleClick(e)
        End Sub

        ''' <summary>A check box commits at once, so AfterEdit follows the click.</summary>
        Protected Overrides Sub OnCellMouseUp(e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseUp(e)
            If IsCurrentCellInEditMode AndAlso TypeOf CurrentCell Is DataGridViewCheckBoxCell Then EndEdit()
        End Sub

        ''' <summary>A click does not start editing a text cell (typing and F2 do).</summary>
        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            If mClick AndAlso TypeOf Columns(e.ColumnIndex) IsNot DataGridViewCheckBoxColumn Then e.Cancel = True
            MyBase.OnCellBeginEdit(e)
        End Sub

        Protected Overrides Sub OnCellEndEdit(e As DataGridViewCellEventArgs)
            If mTestoEdit IsNot Nothing Then Return
            MyBase.OnCellEndEdit(e)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(e.ColumnIndex))
        End Sub

        ''' <summary>
        ''' A header click raises BeforeSort (which may cancel), sorts a sortable source by the
        ''' column's field (a plain list is left to the BeforeSort handler), then AfterSort.
        ''' </summary>
        Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            If AllowSorting = AllowSortingEnum.None OrElse e.Button <> MouseButtons.Left OrElse e.ColumnIndex < 0 Then Return
            Dim p As Point = PointToClient(MousePosition)
            If suBordoColonna(p.X, p.Y) >= 0 Then Return
            Dim order As SortFlags = If(mSortCol = e.ColumnIndex AndAlso mSortOrder = SortFlags.Ascending, SortFlags.Descending, SortFlags.Ascending)
            Dim a As New SortColEventArgs(e.ColumnIndex, order)
            RaiseEvent BeforeSort(Me, a)
            If a.Cancel Then Return
            If mBs IsNot Nothing AndAlso mBs.SupportsSorting AndAlso Not mCols(e.ColumnIndex).IsUnbound Then
                mBs.Sort = mCols(e.ColumnIndex).C.DataPropertyName & If(order = SortFlags.Descending, " DESC", " ASC")
            End If
            mSortCol = e.ColumnIndex
            mSortOrder = order
            ShowSortAt(order, e.ColumnIndex)
            RaiseEvent AfterSort(Me, a)
        End Sub
#End Region

    End Class

End Namespace
