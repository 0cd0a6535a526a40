Imports System.ComponentModel
Imports Landador.Modbus

Namespace ModbusUI
    ''' <summary>
    ''' Pannello Modbus della finestra di mappatura: a sinistra gli slave con le loro aree, a
    ''' destra una riga per indirizzo dell'area scelta con le variabili S7 mappate. Le variabili S7
    ''' trascinate sulla griglia arrivano al form con l'evento DragDrop del controllo, la riga sotto
    ''' il cursore diventa la riga di partenza. Canc toglie le mappature delle righe scelte.
    ''' </summary>
    Public Class ModbusSlaveControl
        Inherits UserControl

        ''' <summary>
        ''' Root nodes are tagged with a ModbusSlave and their children with a MemoryArea; the
        ''' MemoryArea property reads this tag.
        ''' </summary>
        Private WithEvents TV As New TreeView With {.Dock = DockStyle.Left, .Width = 194, .HideSelection = False}
        Private ReadOnly VSplitter As New Splitter With {.Dock = DockStyle.Left}
        ''' <summary>
        ''' Virtual mode: the grid keeps no cell values and asks CellValueNeeded for each one, so
        ''' UpdateGrid only has to fill mRows and set RowCount.
        ''' </summary>
        Private WithEvents grd As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True, .ReadOnly = True, .AllowDrop = True,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .BackgroundColor = SystemColors.Window}
        ''' <summary>
        ''' Both are the caller's objects, kept by reference from UpdateTV; EliminaVariabili removes
        ''' from both so the dictionary and the list stay in step.
        ''' </summary>
        Private mDictionaryVars As Dictionary(Of Variable, Landador.Mapping.Mapping)
        Private mMappings As List(Of Landador.Mapping.Mapping)
        ''' <summary>
        ''' One row per address of the area and four columns (address, bit, type, S7 text); it
        ''' starts with zero rows so CellValueNeeded finds nothing before the first UpdateGrid.
        ''' </summary>
        Private mRows(,) As String = New String(-1, 3) {}

        Public Sub New()
            grd.Columns.Add("Address", Risorse.TestiComuni.Indirizzo)
            grd.Columns.Add("Bit", "Bit")
            grd.Columns.Add("DataType", Risorse.TestiComuni.TipoDato)
            grd.Columns.Add("S7", "S7")
            grd.Columns(0).Width = 55
            grd.Columns(1).Width = 40
            grd.Columns(2).Width = 110
            grd.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Controls.Add(grd)
            Controls.Add(VSplitter)
            Controls.Add(TV)
        End Sub

        ''' <summary>
        ''' Not shown in the designer and not written into designer code; the value is simply the
        ''' tree width.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property SplitPosizion As Integer
            Get
                Return TV.Width
            End Get
            Set(value As Integer)
                TV.Width = value
            End Set
        End Property

        ''' <summary>
        ''' L'area scelta nell'albero, Nothing se è scelto uno slave o nulla.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property MemoryArea As MemoryArea
            Get
                If TV.SelectedNode Is Nothing Then Return Nothing
                Return TryCast(TV.SelectedNode.Tag, MemoryArea)
            End Get
        End Property

        ''' <summary>
        ''' Stores the shared dictionary and list, rebuilds the tree and selects the first area,
        ''' which reaches UpdateGrid through AfterSelect; with no area at all, UpdateGrid is called
        ''' directly so the grid is emptied.
        ''' </summary>
        Public Sub UpdateTV(slaves As ModbusSlaves, dict As Dictionary(Of Variable, Landador.Mapping.Mapping), mappings As List(Of Landador.Mapping.Mapping))
            mDictionaryVars = dict
            mMappings = mappings
            TV.BeginUpdate()
            TV.Nodes.Clear()
            For Each slave In slaves
                Dim ns As TreeNode = TV.Nodes.Add(slave.Name)
                ns.Tag = slave
                For Each area In slave.MemoryAreas
                    ns.Nodes.Add(New TreeNode(areaText(area)) With {.Tag = area})
                Next
            Next
            TV.ExpandAll()
            TV.EndUpdate()
            ' The first area of the first slave that has any areas; slaves without areas are
            ' skipped.
            Dim first = TV.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).FirstOrDefault()
            If first IsNot Nothing Then TV.SelectedNode = first Else UpdateGrid()
        End Sub

        Friend Shared Function areaText(area As MemoryArea) As String
            ' An area with StartAddress 100 and Size 10 shows the range 100-109, that is the first
            ' and last address it covers.
            Return String.Format("{0} ({1} {2}-{3})", area.Name, area.AreaType, area.StartAddress, area.StartAddress + area.Size - 1)
        End Function

        Private Sub TV_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TV.AfterSelect
            UpdateGrid()
        End Sub

        ''' <summary>
        ''' Indirizzo (base 1) della riga corrente della griglia; i valori partono dal bit 0.
        ''' </summary>
        Public Function GetStartingRow(ByRef addr As UShort, ByRef bit As Integer) As Boolean
            If MemoryArea Is Nothing OrElse grd.CurrentCell Is Nothing Then Return False
            ' The row index is the offset from the area start: row 3 of an area starting at 40
            ' gives address 43.
            addr = CUShort(MemoryArea.StartAddress + grd.CurrentCell.RowIndex)
            bit = 0
            Return True
        End Function

        ''' <summary>
        ''' Toglie dall'area le variabili che occupano i wordCount registri (o bit) da addr, o
        ''' wordCount + 1 se freeAddr (BOOL nei registri, l'ultimo registro può essere parziale),
        ''' con le loro mappature.
        ''' </summary>
        Public Sub EliminaVariabili(freeAddr As Boolean, addr As UShort, wordCount As Integer)
            Dim n As Integer = If(freeAddr, wordCount + 1, wordCount)
            If MemoryArea Is Nothing OrElse n <= 0 Then Return
            ' Overlap of the ranges [AddressBase1, AddressBase1 + WordCount) and [addr, addr + n):
            ' with addr 10 and n 2, a DWord at 9 (9-10) is removed and one at 12 is not. ToList
            ' takes a copy because the loop removes from Variables.
            For Each v In MemoryArea.Variables.Where(Function(x) x.AddressBase1 < addr + n AndAlso x.AddressBase1 + x.WordCount > addr).ToList()
                Dim m As Landador.Mapping.Mapping = Nothing
                ' A variable without a mapping is still removed from the area.
                If mDictionaryVars.TryGetValue(v, m) Then
                    mMappings.Remove(m)
                    mDictionaryVars.Remove(v)
                End If
                MemoryArea.Variables.Remove(v)
            Next
        End Sub

        ''' <summary>
        ''' Ricostruisce le righe dell'area: indirizzo, bit, tipo e variabile S7 di ogni
        ''' variabile Modbus (il nome è ripetuto, tra parentesi, nei registri successivi).
        ''' </summary>
        Public Sub UpdateGrid()
            Dim area As MemoryArea = MemoryArea
            Dim size As Integer = If(area Is Nothing, 0, area.Size)
            ' With no area, size 0 gives an empty array and the grid ends with no rows.
            mRows = New String(size - 1, 3) {}
            If area IsNot Nothing Then
                For r As Integer = 0 To size - 1
                    mRows(r, 0) = (area.StartAddress + r).ToString
                Next
                ' Sorting by Bit lists the bits of a register in ascending order; variables
                ' without a bit have -1 and come first.
                For Each v In area.Variables.OrderBy(Function(x) x.Bit)
                    Dim s7 As String = String.Empty
                    Dim m As Landador.Mapping.Mapping = Nothing
                    ' The S7 text is the mapping's ParametersMap1 joined with dots; unmapped
                    ' variables show nothing.
                    If mDictionaryVars IsNot Nothing AndAlso mDictionaryVars.TryGetValue(v, m) Then s7 = String.Join(".", m.ParametersMap1)
                    Dim r As Integer = v.AddressBase1 - area.StartAddress
                    ' BOOLs of a register area share their register's row: bits 0 and 3 mapped to
                    ' x and y give "0, 3" in the bit column and "0: x, 3: y" in the S7 column.
                    ' Variables outside the area are skipped.
                    If area.IsRegisterArea AndAlso v.Bit >= 0 Then
                        If r >= 0 AndAlso r < size Then
                            mRows(r, 1) = If(mRows(r, 1) Is Nothing, "", mRows(r, 1) & ", ") & v.Bit
                            mRows(r, 2) = v.DataType.ToString
                            mRows(r, 3) = If(mRows(r, 3) Is Nothing, "", mRows(r, 3) & ", ") & v.Bit & ": " & s7
                        End If
                    Else
                        ' A variable fills one row per register: the first shows the type (with
                        ' [Length] for arrays) and the S7 name, the following ones no type and the
                        ' name in parentheses. A DWordInteger at row 5 fills rows 5 and 6; rows
                        ' past the area end are skipped.
                        For k As Integer = 0 To v.WordCount - 1
                            If r + k >= 0 AndAlso r + k < size Then
                                mRows(r + k, 2) = If(k = 0, v.DataType.ToString & If(v.DataType >= ModbusSlaveDataType.ArrayWordInteger, "[" & v.Length & "]", ""), "")
                                mRows(r + k, 3) = If(k = 0, s7, "(" & s7 & ")")
                            End If
                        Next
                    End If
                Next
            End If
            ' Going through zero rebuilds every row, so the grid asks for all values again even
            ' when the size has not changed.
            grd.RowCount = 0
            grd.RowCount = size
            grd.Invalidate()
        End Sub

        Private Sub grd_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles grd.CellValueNeeded
            ' Guards against a request for a row beyond mRows.
            If e.RowIndex < mRows.GetLength(0) Then e.Value = mRows(e.RowIndex, e.ColumnIndex)
        End Sub

        Private Sub grd_DragOver(sender As Object, e As DragEventArgs) Handles grd.DragOver, grd.DragEnter
            ' A drop is accepted only while an area is chosen. The current cell follows the
            ' cursor, so GetStartingRow at drop time returns the row under the cursor.
            e.Effect = If(MemoryArea Is Nothing, DragDropEffects.None, DragDropEffects.Move)
            Dim p As Point = grd.PointToClient(New Point(e.X, e.Y))
            Dim hit = grd.HitTest(p.X, p.Y)
            If hit.RowIndex >= 0 AndAlso (grd.CurrentCell Is Nothing OrElse grd.CurrentCell.RowIndex <> hit.RowIndex) Then
                grd.CurrentCell = grd.Rows(hit.RowIndex).Cells(0)
            End If
        End Sub

        Private Sub grd_DragDrop(sender As Object, e As DragEventArgs) Handles grd.DragDrop
            ' Passes the grid's drop on as the control's own DragDrop event, where the form
            ' handles it.
            OnDragDrop(e)
        End Sub

        Private Sub grd_KeyDown(sender As Object, e As KeyEventArgs) Handles grd.KeyDown
            If e.KeyCode <> Keys.Delete OrElse MemoryArea Is Nothing Then Return
            For Each row As DataGridViewRow In grd.SelectedRows
                ' Each selected row frees just its own address, but the overlap test removes any
                ' variable that touches it entirely, including the other registers of a DWord or
                ' an array.
                EliminaVariabili(False, CUShort(MemoryArea.StartAddress + row.Index), 1)
            Next
            UpdateGrid()
            ' TextChanged tells the container that the mappings have changed.
            OnTextChanged(EventArgs.Empty)
        End Sub
    End Class
End Namespace
