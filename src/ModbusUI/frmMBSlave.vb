Imports Landador.Modbus

Namespace ModbusUI
    ''' <summary>
    ''' Configurazione degli slave Modbus e delle loro aree di memoria: albero a sinistra,
    ''' proprietà dell'elemento scelto a destra. OK (Mapping) chiude con DialogResult.OK perché il
    ''' chiamante apra la mappatura. Con il driver avviato la configurazione non si modifica.
    ''' </summary>
    Public Class frmMBSlave
        Inherits Form
        Implements IModbusSlaveForm

        ''' <summary>
        ''' Gives the form the project, the driver state, the modified flag, the icon and the help.
        ''' </summary>
        Private ReadOnly mApp As IModbusSlaveApplication
        Private WithEvents TV As New TreeView With {.Dock = DockStyle.Left, .Width = 200, .HideSelection = False}
        Private ReadOnly Splitter As New Splitter With {.Dock = DockStyle.Left}
        Private WithEvents PG As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}
        Private WithEvents btnAddSlave As New Button With {.Text = ModbusUIConfig.AddSlave, .AutoSize = True}
        Private WithEvents btnAddArea As New Button With {.Text = ModbusUIConfig.AddArea, .AutoSize = True}
        Private WithEvents btnRemove As New Button With {.Text = ModbusUIConfig.Remove, .AutoSize = True}
        ''' <summary>
        ''' A button's DialogResult closes the modal form with that result without any click
        ''' handler.
        ''' </summary>
        Private WithEvents btnOK As New Button With {.Text = ModbusUIConfig.Mapping, .AutoSize = True, .DialogResult = DialogResult.OK}
        Private WithEvents btnClose As New Button With {.Text = ModbusUIConfig.Close, .AutoSize = True, .DialogResult = DialogResult.Cancel}
        Private WithEvents btnHelp As New Button With {.Text = "?", .Width = 30}

        Public Sub New(app As IModbusSlaveApplication)
            mApp = app
            Text = "Modbus slave"
            Size = New Size(640, 420)
            MinimizeBox = False
            ShowInTaskbar = False
            Dim pnlDown As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .Padding = New Padding(4)}
            pnlDown.Controls.AddRange(New Control() {btnAddSlave, btnAddArea, btnRemove, btnOK, btnClose, btnHelp})
            Controls.Add(PG)
            Controls.Add(Splitter)
            Controls.Add(TV)
            Controls.Add(pnlDown)
            CancelButton = btnClose
        End Sub

        Public Property Impostazioni As Landador.ImpostazioniFinestra
            Get
                ' When the window is maximized or minimized, RestoreBounds keeps the normal size,
                ' so what is saved can still be restored.
                Dim r As Rectangle = If(WindowState = FormWindowState.Normal, Bounds, RestoreBounds)
                Return New Landador.ImpostazioniFinestra With {.WindowState = WindowState, .Left = r.Left, .Top = r.Top,
                    .Width = r.Width, .Height = r.Height, .PosSplitter = TV.Width}
            End Get
            Set(value As Landador.ImpostazioniFinestra)
                ' Width 0 or less means there are no saved settings, and the form keeps its
                ' default placement.
                If value.Width <= 0 Then Return
                StartPosition = FormStartPosition.Manual
                SetBounds(value.Left, value.Top, value.Width, value.Height)
                ' A window saved as minimized reopens in the normal state.
                WindowState = If(value.WindowState = FormWindowState.Minimized, FormWindowState.Normal, value.WindowState)
                If value.PosSplitter > 0 Then TV.Width = value.PosSplitter
            End Set
        End Property

        Private ReadOnly Property Slaves As ModbusSlaves
            Get
                Return mApp.Project.Slaves
            End Get
        End Property

        Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load
            mApp.MainForm = Me
            Icon = mApp.Icon
            ' While the driver is running only Mapping, Close and help stay active.
            Dim editable As Boolean = Not mApp.DriverAvviato
            btnAddSlave.Enabled = editable
            btnAddArea.Enabled = editable
            btnRemove.Enabled = editable
            PG.Enabled = editable
            updateTV(Nothing)
        End Sub

        ''' <summary>
        ''' Rebuilds the tree and reselects the node whose Tag is the same object as selected.
        ''' Otherwise the first slave is selected, and an empty tree leaves the PropertyGrid with
        ''' Nothing.
        ''' </summary>
        Private Sub updateTV(selected As Object)
            TV.BeginUpdate()
            TV.Nodes.Clear()
            For Each slave In Slaves
                Dim ns As TreeNode = TV.Nodes.Add(slave.Name)
                ns.Tag = slave
                If slave Is selected Then TV.SelectedNode = ns
                For Each area In slave.MemoryAreas
                    Dim na As TreeNode = ns.Nodes.Add(ModbusSlaveControl.areaText(area))
                    na.Tag = area
                    If area Is selected Then TV.SelectedNode = na
                Next
            Next
            TV.ExpandAll()
            TV.EndUpdate()
            If TV.SelectedNode Is Nothing AndAlso TV.Nodes.Count > 0 Then TV.SelectedNode = TV.Nodes(0)
            PG.SelectedObject = TV.SelectedNode?.Tag
        End Sub

        Private Sub TV_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TV.AfterSelect
            PG.SelectedObject = e.Node.Tag
        End Sub

        Private Sub PG_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PG.PropertyValueChanged
            mApp.Modificato = True
            ' Rebuilt because an edit can change a node's text (a name, or an area's type and
            ' range); the edited object stays selected.
            updateTV(PG.SelectedObject)
        End Sub

        ''' <summary>
        ''' Returns the first free number: with Slave1 and Slave3 present it gives Slave2. The
        ''' comparison is case-sensitive.
        ''' </summary>
        Private Shared Function uniqueName(prefix As String, names As IEnumerable(Of String)) As String
            Dim i As Integer = 1
            While names.Contains(prefix & i)
                i += 1
            End While
            Return prefix & i
        End Function

        Private Sub btnAddSlave_Click(sender As Object, e As EventArgs) Handles btnAddSlave.Click
            Dim slave As New ModbusSlave With {.Name = uniqueName("Slave", Slaves.Select(Function(s) s.Name))}
            Slaves.Add(slave)
            mApp.Modificato = True
            updateTV(slave)
        End Sub

        Private Sub btnAddArea_Click(sender As Object, e As EventArgs) Handles btnAddArea.Click
            If TV.SelectedNode Is Nothing Then Return
            ' The chosen slave, or the parent slave when an area is chosen.
            Dim slave As ModbusSlave = If(TryCast(TV.SelectedNode.Tag, ModbusSlave), CType(TV.SelectedNode.Parent?.Tag, ModbusSlave))
            Dim area As New MemoryArea With {.Name = uniqueName("Area", slave.MemoryAreas.Select(Function(a) a.Name))}
            slave.MemoryAreas.Add(area)
            mApp.Modificato = True
            updateTV(area)
        End Sub

        ''' <summary>
        ''' Toglie lo slave o l'area scelti insieme alle mappature delle loro variabili.
        ''' </summary>
        Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
            If TV.SelectedNode Is Nothing Then Return
            Dim area As MemoryArea = TryCast(TV.SelectedNode.Tag, MemoryArea)
            Dim slave As ModbusSlave = TryCast(TV.SelectedNode.Tag, ModbusSlave)
            ' Mappings are removed before the area or slave, while their variables can still be
            ' reached: the area's own variables, or the variables of every area of the slave.
            For Each v In If(area IsNot Nothing, area.Variables, slave.MemoryAreas.SelectMany(Function(a) a.Variables))
                Dim m As Landador.Mapping.Mapping = Nothing
                If mApp.Project.DictionaryVars.TryGetValue(v, m) Then
                    mApp.Project.Mappings.Remove(m)
                    mApp.Project.DictionaryVars.Remove(v)
                End If
            Next
            ' An area is removed through its Parent slave's collection.
            If area IsNot Nothing Then area.Parent.MemoryAreas.Remove(area) Else Slaves.Remove(slave)
            mApp.Modificato = True
            updateTV(Nothing)
        End Sub

        Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
            ' The help topic path is relative to the application's help.
            mApp.HTMLHelp.VisualizzaTopic("MBS\ModbusSlave.htm", Me)
        End Sub
    End Class
End Namespace
