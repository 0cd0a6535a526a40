Namespace Database
    ''' <summary>
    ''' Database connections, their devices (tables) and variables (rows): add, rename in the
    ''' property grid, remove. While the driver runs nothing can be changed. The Mapping button
    ''' returns OK, so frmMain opens the database mapping next.
    ''' </summary>
    Friend Class frmDatabaseMain
        Inherits Form

        ''' <summary>
        ''' mApp is read once when the form is built, so modMain.LandadorApplication must already be
        ''' set before any instance is created. Every later step reaches the project, the driver
        ''' state, the modified flag and the help through it.
        ''' </summary>
        Private ReadOnly mApp As IDatabaseApplication = modMain.LandadorApplication
        ''' <summary>
        ''' Each node's Tag holds the model object it shows: a connection at level 0, a device at
        ''' level 1 and a variable at level 2. The handlers below cast Tag according to the node's
        ''' level.
        ''' </summary>
        Private WithEvents TV As New TreeView With {.Dock = DockStyle.Left, .Width = 220, .HideSelection = False}
        Private WithEvents PG As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}
        Private WithEvents tsConnessione As New ToolStripButton(Testo("New connection", "Nuova connessione"))
        Private WithEvents tsDispositivo As New ToolStripButton(Testo("New device", "Nuovo dispositivo"))
        Private WithEvents tsVariabile As New ToolStripButton(Testo("New variable", "Nuova variabile"))
        Private WithEvents tsElimina As New ToolStripButton(Testo("Delete", "Elimina"))
        Private WithEvents btnHelp As New Button With {.Text = Testo("Help", "Guida")}
        ''' <summary>
        ''' Neither button needs a Click handler, because a button with a DialogResult closes a
        ''' modal form with that result.
        ''' </summary>
        Private ReadOnly btnClose As New Button With {.Text = Testo("Close", "Chiudi"), .DialogResult = DialogResult.Cancel}
        Private ReadOnly btnMapping As New Button With {.Text = "Mapping", .DialogResult = DialogResult.OK}

        Public Sub New()
            Text = "Database"
            Icon = mApp.Icon
            Size = New Size(700, 450)
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            Tag = "Database\Database.htm"
            Dim ts As New ToolStrip
            ts.Items.AddRange({tsConnessione, tsDispositivo, tsVariabile, tsElimina})
            Dim pnlDown As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
            pnlDown.Controls.AddRange({btnMapping, btnClose, btnHelp})
            ' WinForms docks controls from the end of the collection backwards. So pnlDown and the
            ' tool strip take their edges first, then TV, then the splitter beside it, and PG
            ' fills what is left. Reordering this array moves the splitter away from TV.
            Controls.AddRange({PG, New Splitter With {.Dock = DockStyle.Left}, TV, ts, pnlDown})
            CancelButton = btnClose
            ' The tree mirrors the project's three levels in list order, so each node's Tag is the
            ' same object that the buttons later add to or remove from the model lists.
            For Each c In mApp.Project.Connessioni
                Dim nc = aggiungi(TV.Nodes, c, c.Name)
                For Each d In c.Dispositivi
                    Dim nd = aggiungi(nc.Nodes, d, d.Name)
                    For Each v In d.Variabili
                        aggiungi(nd.Nodes, v, v.Name)
                    Next
                Next
            Next
            TV.ExpandAll()
            ' No node is selected yet, so at most New connection is enabled, and only while the
            ' driver is stopped.
            abilita()
        End Sub

        Public Property Impostazioni As Landador.ImpostazioniFinestra
            Get
                ' PosSplitter stores the tree's width, which is what dragging the splitter
                ' changes.
                Return New Landador.ImpostazioniFinestra With {.WindowState = WindowState, .Left = Left, .Top = Top,
                    .Width = Width, .Height = Height, .PosSplitter = TV.Width}
            End Get
            Set(value As Landador.ImpostazioniFinestra)
                ' Manual start position is needed here, otherwise the CenterParent set in New
                ' would override the saved bounds when the form is shown.
                StartPosition = FormStartPosition.Manual
                SetBounds(value.Left, value.Top, value.Width, value.Height)
                ' A window saved as minimized is restored as Normal, so the dialog does not open
                ' as an icon.
                WindowState = If(value.WindowState = FormWindowState.Minimized, FormWindowState.Normal, value.WindowState)
                ' A value of 0 or less means no saved width, so the default of 220 stays.
                If value.PosSplitter > 0 Then TV.Width = value.PosSplitter
            End Set
        End Property

        Private Function aggiungi(nodi As TreeNodeCollection, item As Object, nome As String) As TreeNode
            Dim n = nodi.Add(nome)
            n.Tag = item
            Return n
        End Function

        ''' <summary>
        ''' The selected node, or its ancestor, at the given level (0 connection, 1 device).
        ''' </summary>
        Private Function nodo(livello As Integer) As TreeNode
            Dim n = TV.SelectedNode
            ' Only a node deeper than the level asked for climbs up; a shallower node is returned
            ' as it is. For example, nodo(1) with a connection selected returns that connection at
            ' level 0.
            While n IsNot Nothing AndAlso n.Level > livello
                n = n.Parent
            End While
            Return n
        End Function

        Private Shared Function nomeUnico(nome As String, nodi As TreeNodeCollection) As String
            Dim i As Integer = 1
            ' The loop tries nome1, nome2 and so on against the sibling texts only. With DB1 and
            ' DB3 present, the result is DB2. A bare "DB" with no number is never produced.
            While nodi.Cast(Of TreeNode).Any(Function(n) n.Text = nome & i)
                i += 1
            End While
            Return nome & i
        End Function

        Private Sub abilita()
            Dim libero As Boolean = Not mApp.DriverAvviato
            tsConnessione.Enabled = libero
            tsDispositivo.Enabled = libero AndAlso nodo(0) IsNot Nothing
            ' The Level = 1 test is needed because nodo(1) returns the connection itself when a
            ' connection is selected, and a variable can only go under a device.
            tsVariabile.Enabled = libero AndAlso nodo(1) IsNot Nothing AndAlso nodo(1).Level = 1
            tsElimina.Enabled = libero AndAlso TV.SelectedNode IsNot Nothing
            ' Disabling the grid keeps names and settings from changing while the driver runs.
            PG.Enabled = libero
        End Sub

        Private Sub nuovo(nodi As TreeNodeCollection, item As Object, nome As String)
            ' Selecting the new node fires AfterSelect, which shows the node in the grid and runs
            ' abilita again.
            TV.SelectedNode = aggiungi(nodi, item, nome)
            mApp.Modificato = True
        End Sub

        Private Sub tsConnessione_Click(sender As Object, e As EventArgs) Handles tsConnessione.Click
            ' The default connection string targets a local PostgreSQL server with an empty
            ' password; the user edits it afterwards in the property grid.
            Dim c As New Driver.ConnessioneDB With {.Name = nomeUnico("DB", TV.Nodes),
                .ConnectionString = "Host=127.0.0.1;Port=5432;Database=postgres;Username=postgres;Password="}
            mApp.Project.Connessioni.Add(c)
            nuovo(TV.Nodes, c, c.Name)
        End Sub

        Private Sub tsDispositivo_Click(sender As Object, e As EventArgs) Handles tsDispositivo.Click
            ' n cannot be Nothing here, because the button is enabled only when nodo(0) finds a
            ' node, and that node is at level 0, so its Tag is a ConnessioneDB.
            Dim n = nodo(0)
            Dim d As New Driver.Dispositivo With {.Name = nomeUnico("tags", n.Nodes)}
            DirectCast(n.Tag, Driver.ConnessioneDB).Dispositivi.Add(d)
            nuovo(n.Nodes, d, d.Name)
        End Sub

        Private Sub tsVariabile_Click(sender As Object, e As EventArgs) Handles tsVariabile.Click
            ' The button is enabled only when nodo(1) returns a level-1 node, so its Tag is a
            ' Dispositivo.
            Dim n = nodo(1)
            Dim v As New Driver.Variabile With {.Name = nomeUnico("var", n.Nodes)}
            DirectCast(n.Tag, Driver.Dispositivo).Variabili.Add(v)
            nuovo(n.Nodes, v, v.Name)
        End Sub

        ''' <summary>
        ''' A removed item loses the link to its owner, so its mappings write nothing and are
        ''' dropped when the project is checked again.
        ''' </summary>
        Private Sub tsElimina_Click(sender As Object, e As EventArgs) Handles tsElimina.Click
            Dim n = TV.SelectedNode
            ' The model object is removed before the node, because its owner is read from the
            ' parent node's Tag.
            Select Case n.Level
                Case 0
                    mApp.Project.Connessioni.Remove(DirectCast(n.Tag, Driver.ConnessioneDB))
                Case 1
                    DirectCast(n.Parent.Tag, Driver.ConnessioneDB).Dispositivi.Remove(DirectCast(n.Tag, Driver.Dispositivo))
                Case 2
                    DirectCast(n.Parent.Tag, Driver.Dispositivo).Variabili.Remove(DirectCast(n.Tag, Driver.Variabile))
            End Select
            n.Remove()
            mApp.Modificato = True
            ' abilita runs here as well, so the buttons match whatever selection the tree keeps
            ' after the node is gone.
            abilita()
        End Sub

        Private Sub TV_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TV.AfterSelect
            ' The grid edits the model object directly; only a change to Name needs the check
            ' below.
            PG.SelectedObject = e.Node.Tag
            abilita()
        End Sub

        ''' <summary>
        ''' Names find the items again when the project is read, so an empty name or one already
        ''' used beside it is refused.
        ''' </summary>
        Private Sub PG_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PG.PropertyValueChanged
            Dim n = TV.SelectedNode
            If e.ChangedItem.PropertyDescriptor.Name = "Name" Then
                Dim nome = CStr(e.ChangedItem.Value)
                ' Siblings are the root nodes for a connection, otherwise the parent's children.
                ' Names are unique only under the same owner, so two devices in different
                ' connections may share a name.
                Dim fratelli = If(n.Parent Is Nothing, TV.Nodes, n.Parent.Nodes)
                If String.IsNullOrWhiteSpace(nome) OrElse fratelli.Cast(Of TreeNode).Any(Function(x) x IsNot n AndAlso x.Text = nome) Then
                    ' The old name, still held in the node's text, is written back to the object,
                    ' which undoes the grid's change.
                    e.ChangedItem.PropertyDescriptor.SetValue(n.Tag, n.Text)
                    PG.Refresh()
                    MessageBox.Show(Me, Testo("The name is empty or already used.", "Il nome è vuoto o già usato."), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The node's text follows only an accepted name, so it always holds the last valid
                ' name that the rejection branch restores.
                n.Text = nome
            End If
            mApp.Modificato = True
        End Sub

        Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
            ' Tag holds the help page path that was set in New.
            mApp.HTMLHelp.VisualizzaTopic(Tag.ToString(), Nothing)
        End Sub
    End Class
End Namespace
