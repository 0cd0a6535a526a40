Namespace Database
    ''' <summary>
    ''' Left: the connections with their devices. Right: the selected device's variables with the
    ''' S7 variable mapped to each. S7 variables dropped on a row are mapped from that row down
    ''' (frmDatabaseMapping); Delete removes the mappings of the selected rows.
    ''' </summary>
    Friend Class DatabaseControl
        Inherits UserControl

        Private WithEvents TV As New TreeView With {.Dock = DockStyle.Left, .Width = 180, .HideSelection = False}
        Private ReadOnly VSplitter As New Splitter With {.Dock = DockStyle.Left}
        Private WithEvents grd As New DataGridView With {.Dock = DockStyle.Fill, .AllowDrop = True, .ReadOnly = True,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
        Private mProject As Driver.DatabaseProject
        Private mMappings As List(Of Landador.Mapping.Mapping)
        Private mDispositivo As Driver.Dispositivo

        Public Sub New()
            grd.Columns.Add("Name", Testo("Name", "Nome"))
            grd.Columns.Add("S7", Testo("S7 variable", "Variabile S7"))
            Controls.Add(grd)
            Controls.Add(VSplitter)
            Controls.Add(TV)
        End Sub

        Public Property SplitPosition As Integer
            Get
                Return TV.Width
            End Get
            Set(value As Integer)
                TV.Width = value
            End Set
        End Property

        Public Property GrdColumnsWidth As List(Of Integer)
            Get
                Return grd.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Width).ToList()
            End Get
            Set(value As List(Of Integer))
                For i As Integer = 0 To Math.Min(grd.Columns.Count, value.Count) - 1
                    grd.Columns(i).Width = value(i)
                Next
            End Set
        End Property

        Public Sub UpdateTV(p As Driver.DatabaseProject, mappings As List(Of Landador.Mapping.Mapping))
            mProject = p
            mMappings = mappings
            TV.BeginUpdate()
            TV.Nodes.Clear()
            For Each c In p.Connessioni
                Dim n = TV.Nodes.Add(c.Name)
                For Each d In c.Dispositivi
                    n.Nodes.Add(New TreeNode(d.Name) With {.Tag = d})
                Next
            Next
            TV.EndUpdate()
            TV.ExpandAll()
            If TV.Nodes.Count > 0 AndAlso TV.Nodes(0).Nodes.Count > 0 Then TV.SelectedNode = TV.Nodes(0).Nodes(0)
        End Sub

        Private Sub TV_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TV.AfterSelect
            mDispositivo = TryCast(e.Node.Tag, Driver.Dispositivo)
            UpdateGrid()
        End Sub

        Public Sub UpdateGrid()
            grd.Rows.Clear()
            If mDispositivo Is Nothing Then Exit Sub
            For Each v In mDispositivo.Variabili
                Dim m As Landador.Mapping.Mapping = Nothing
                mProject.DictionaryVars.TryGetValue(v, m)
                grd.Rows.Add(v.Name, If(m Is Nothing, "", String.Join(" - ", m.ParametersMap1)))
            Next
        End Sub

        ''' <summary>
        ''' A device row is the current one: the drop starts there.
        ''' </summary>
        Public ReadOnly Property IsStartingRowOK As Boolean
            Get
                Return mDispositivo IsNot Nothing AndAlso grd.CurrentRow IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The i-th variable from the starting row; Nothing past the last row.
        ''' </summary>
        Public Function GetVar(i As Integer) As Driver.Variabile
            Dim riga As Integer = grd.CurrentRow.Index + i
            If riga >= mDispositivo.Variabili.Count Then Return Nothing
            Return mDispositivo.Variabili(riga)
        End Function

        ''' <summary>
        ''' Removes the mappings of count rows from the starting row (the variables stay).
        ''' </summary>
        Public Sub EliminaVariabili(count As Integer)
            For i As Integer = 0 To count - 1
                Dim v = GetVar(i)
                If v Is Nothing Then Exit For
                togliMapping(v)
            Next
        End Sub

        Private Sub togliMapping(v As Driver.Variabile)
            Dim m As Landador.Mapping.Mapping = Nothing
            If mProject.DictionaryVars.TryGetValue(v, m) Then
                ' The S7 side stays hooked to its variable: it must no longer write here.
                m.Map1.MappedVar = Nothing
                mMappings.Remove(m)
                mProject.DictionaryVars.Remove(v)
            End If
        End Sub

        Private Sub grd_KeyDown(sender As Object, e As KeyEventArgs) Handles grd.KeyDown
            If e.KeyCode = Keys.Delete AndAlso mDispositivo IsNot Nothing AndAlso grd.SelectedRows.Count > 0 Then
                For Each r As DataGridViewRow In grd.SelectedRows
                    togliMapping(mDispositivo.Variabili(r.Index))
                Next
                UpdateGrid()
                OnTextChanged(EventArgs.Empty)
            End If
        End Sub

        Private Sub grd_DragOver(sender As Object, e As DragEventArgs) Handles grd.DragOver
            e.Effect = If(e.Data.GetDataPresent(GetType(List(Of Landador.Driver.Variabile))), DragDropEffects.Move, DragDropEffects.None)
        End Sub

        ''' <summary>
        ''' The row under the mouse becomes the starting row, then the control raises DragDrop.
        ''' </summary>
        Private Sub grd_DragDrop(sender As Object, e As DragEventArgs) Handles grd.DragDrop
            Dim pt As Point = grd.PointToClient(New Point(e.X, e.Y))
            Dim riga As Integer = grd.HitTest(pt.X, pt.Y).RowIndex
            If riga >= 0 Then grd.CurrentCell = grd.Rows(riga).Cells(0)
            OnDragDrop(e)
        End Sub
    End Class
End Namespace
