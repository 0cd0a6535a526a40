' Edits one PLC connection of the project in a dialog, either creating a new one or changing one
' already shown in the project tree, and lets the user page through every connection. Values go
' from a Connessione into the controls through toFrm and back through fromFrm, getNewConn or
' applicaDriverAvviato; applica chooses among them by whether the driver is running and whether
' the connection is new. Every control change ends in modifica, which sets the modified flag,
' checks names and name uniqueness, and updates the navigation bar buttons. TSAP fields are
' recomputed from CPU type, rack and slot by updateTSAP unless the CPU type is Logo!. Moving to
' another connection applies pending changes first, and the window position is kept in shared
' fields between instances.
Imports Landador.Driver
Imports Landador.Controlli
Imports Landador.Extensions
Imports Landador.RegularExpressions
Imports System.ComponentModel

Namespace Finestre
Friend Class frmConnessioni
    Private mLandadorApplication As LandadorApplication
    Private mConnessione As Connessione
    Private mNodoConnessione As NodoConnessione
    ''' <summary>
    ''' True while the form holds a connection not yet in the project; applica clears it after
    ''' adding, so a later Apply updates that same object instead of adding it again.
    ''' </summary>
    Private mNuova As Boolean
    ''' <summary>
    ''' Set by modifica: mModificato means unsaved edits, mIsOK is the last validation result, which
    ''' gates OK and PageUp/PageDown.
    ''' </summary>
    Private mModificato As Boolean
    Private mIsOK As Boolean
    ''' <summary>
    ''' Keeps modifica inert while InitializeComponent raises change events; it is cleared at the
    ''' end of the constructor, so events raised during Load do run modifica.
    ''' </summary>
    Private mStartup As Boolean = True
    Private Const MAX_PORT_NUM As Integer = 16
    Private mEP As New ErrorProvider
    ''' <summary>
    ''' Navigation indexes into this list, taken from the project when the form is built.
    ''' </summary>
    Private mConnessioni As List(Of Connessione)
    ''' <summary>
    ''' Last field the user left, used to give focus back after a navigation button took it.
    ''' </summary>
    Private mControlloPrec As Control

    ''' <summary>
    ''' Shared so the next instance reopens where the last one closed; -1 in both means no instance
    ''' has closed yet and the designer's start position is kept.
    ''' </summary>
    Private Shared mLeft As Integer = -1
    Private Shared mTop As Integer = -1

    Public Sub New(ByVal ma As LandadorApplication, ByVal conn As NodoConnessione)
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        mLandadorApplication = ma
        mNodoConnessione = conn
        If conn IsNot Nothing Then mConnessione = mNodoConnessione.Connessione
        mConnessioni = mLandadorApplication.Progetto.Connessioni

        ' No node given means a new connection; mConnessione then stays Nothing until applica
        ' builds one.
        mNuova = conn Is Nothing

        posizionaFinestra()

        mStartup = False
    End Sub

    Public Sub New(ByVal ma As LandadorApplication)
        Me.New(ma, Nothing)
    End Sub

    Private Sub posizionaFinestra()
        ' StartPosition must become Manual first, otherwise the form's start position would
        ' override Left and Top when it is shown.
        If Not (mLeft = -1 AndAlso mTop = -1) Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Left = mLeft
            Me.Top = mTop
        End If
    End Sub

#Region "Eventi NavigationBar"
    Private Sub NavigationBar_ButtonHelpClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonHelpClick
        mLandadorApplication.HTMLHelp.VisualizzaTopic("Connessioni.htm", Nothing)
    End Sub

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonOkClick
        ' Applies only if something changed and validation passed, but closes either way, so edits
        ' that fail validation are dropped.
        If mModificato AndAlso mIsOK Then
            applica()
        End If

        Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub
#End Region

    ''' <summary>
    ''' Writes the form back to the model and refreshes the tree node and the owner's bindings;
    ''' called by OK, Apply and before each scroll.
    ''' </summary>
    Private Sub applica()
        ' While the driver runs only the fields it accepts at runtime are written; Load has
        ' already disabled the others.
        If mLandadorApplication.DriverAvviato Then
            applicaDriverAvviato()
        Else
            If mNuova Then
                'creazione nuova connessione
                mConnessione = getNewConn()

                mLandadorApplication.Progetto.Connessioni.Add(mConnessione)

                'aggiunta nodo in progetto
                mNodoConnessione = New NodoConnessione(mConnessione)
                mLandadorApplication.FormMain.TV.Nodes.Add(mNodoConnessione)
                mLandadorApplication.FormMain.TV.SelectedNode = mNodoConnessione
                ' From now on the form edits the object just added, so its index in the connection
                ' list becomes valid for navigation.
                mNuova = False
            Else
                fromFrm()
            End If
        End If

        ' Runs after the writes because applicaDriverAvviato may change txtMaxByteData, whose
        ' event would set the modified flag again.
        modifica(False)
        mLandadorApplication.Modificato = True
        'aggiornamento nodo di progetto
        mNodoConnessione.UpdateName()
        mNodoConnessione.UpdateSubNodes()
        ' Owner must be a frmMain, or the cast fails; resetting its binding source makes its views
        ' show the new values.
        CType(Owner, frmMain).bsConnessione.ResetBindings(False)
    End Sub

    Private Sub init()
        ' Each numeric field gets its allowed range in the tooltip; the bounds come from the
        ' Connessione constants.
        txtRemotePort.AddMinMaxToToolTip(TT, Connessione.PortaRemotaMin, Connessione.PortaRemotaMax)
        txtRemotePort2.AddMinMaxToToolTip(TT, Connessione.PortaRemotaMin, Connessione.PortaRemotaMax)
        txtMaxByteData.AddMinMaxToToolTip(TT, Connessione.MaxByteDataMin, Connessione.MaxByteDataMax)
        txtWatchTime.AddMinMaxToToolTip(TT, Connessione.WatchTimeMin, Connessione.WatchTimeMax)
        txtDelay.AddMinMaxToToolTip(TT, Connessione.DelayMin, Connessione.DelayMax)
        txtTimeout.AddMinMaxToToolTip(TT, Connessione.TimeoutMin, Connessione.TimeoutMax)
        ' Refresh time upper bound is one week in milliseconds: 7 * 24 * 60 * 60 * 1000 =
        ' 604,800,000.
        txtRefreshTime.AddMinMaxToToolTip(TT, 0, 7 * 24 * 60 * 60 * 1000)

        txtRack.Minimum = Connessione.RackMin
        txtRack.Maximum = Connessione.RackMax
        txtSlot.Minimum = Connessione.SlotMin
        txtSlot.Maximum = Connessione.SlotMax

        txtRack2.Minimum = Connessione.RackMin
        txtRack2.Maximum = Connessione.RackMax
        txtSlot2.Minimum = Connessione.SlotMin
        txtSlot2.Maximum = Connessione.SlotMax

        ' The navigation bar calls back into performScroll for First, Next, Previous and Last.
        NavigationBar.PerformScroll = AddressOf performScroll

    End Sub

    Private Sub rendering()
        ' Follows a custom owner colour, keeping the designer colour when the owner uses the
        ' default.
        If Not Owner.BackColor = SystemColors.Control Then
            Me.BackColor = Owner.BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Icon = AssemblyVersion.Icon
        init()
        rendering()

        ' The item order is the stored value: CpuType is saved as SelectedIndex, and the handlers
        ' compare it with CpuTypes, so reordering or inserting items changes the meaning of saved
        ' connections.
        With cmbCpuType.Items
            .Add("S7 300/400")
            .Add("S7 1200/1500")
            .Add("S7 200")
            .Add("Logo!")
        End With

        ' Runs after the combo is filled, since both cancella and toFrm set SelectedIndex and
        ' would fail on an empty list.
        If mNuova Then
            cancella()
        Else
            toFrm()
        End If

        txtNome.Focus()

        ' With the driver running, identity and addressing fields are locked; applicaDriverAvviato
        ' writes only the fields left enabled.
        If mLandadorApplication.DriverAvviato Then
            txtNome.Enabled = False
            cmbCpuType.Enabled = False
            txtRemoteHost.Enabled = False
            txtRemotePort.Enabled = False
            txtRack.Enabled = False
            txtSlot.Enabled = False
            txtLocalTSAPhi.Enabled = False
            txtLocalTSAPlo.Enabled = False
            txtRemoteTSAPhi.Enabled = False
            txtRemoteTSAPlo.Enabled = False

            txtRemoteHost2.Enabled = False
            txtRemotePort2.Enabled = False
            txtRack2.Enabled = False
            txtSlot2.Enabled = False
            txtLocalTSAP2hi.Enabled = False
            txtLocalTSAP2lo.Enabled = False
            txtRemoteTSAP2hi.Enabled = False
            txtRemoteTSAP2lo.Enabled = False
        End If
    End Sub

#Region "Modifiche agli eventi di controllo"
    Private Sub eventiValidating(ByVal sender As Object, ByVal e As EventArgs) Handles _
            txtRemoteHost.TextChanged, _
            txtNome.TextChanged, txtRemoteHost2.TextChanged
        ' Only RegExTextBox2 senders get an error icon; the empty string clears it once the text
        ' matches again.
        Dim txt As RegExTextBox2 = TryCast(sender, RegExTextBox2)
        If txt IsNot Nothing Then
            If txt.IsValid Then
                mEP.SetError(txt, String.Empty)
            Else
                mEP.SetError(txt, txt.GetErrorMessage)
            End If
        End If
        modifica(True)
    End Sub

    Private Sub textbox_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtNome.Enter, txtDescrizione.Enter, txtRemoteHost.Enter, txtWatchTime.Enter, txtDelay.Enter, txtRefreshTime.Enter, txtMaxByteData.Enter, txtTimeout.Enter, txtRemoteHost2.Enter
        selectText(sender)
    End Sub
#End Region

    Private Sub frm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' Saved on every close, OK or not, for the next instance's posizionaFinestra.
        mLeft = Me.Left
        mTop = Me.Top
    End Sub

    ''' <summary>
    ''' Defaults for a new connection. Setting the CPU type, rack and slot raises the change
    ''' handlers, so the TSAP fields are filled by updateTSAP rather than here.
    ''' </summary>
    Private Sub cancella()
        txtNome.Text = String.Empty
        chkActive.Checked = True
        txtDescrizione.Text = String.Empty
        txtRemoteHost.Text = "192.168.xxx.xxx"
        txtRemoteHost2.Text = String.Empty
        txtRemotePort.Value = 102
        txtRemotePort2.Value = 102
        txtWatchTime.Value = 30
        txtDelay.Value = 0
        txtTimeout.Value = 1 * 1000
        txtMaxByteData.Value = 100
        chkEnableRefreshTime.Checked = False
        txtRefreshTime.Value = 1 * 1000
        cmbCpuType.SelectedIndex = 0
        txtRack.Value = 0
        txtSlot.Value = 2
        txtRack2.Value = 0
        txtSlot2.Value = 2
    End Sub

    Private Sub applicaDriverAvviato()
        With mConnessione
            .Enabled = chkActive.Checked
            .WatchTime = txtWatchTime.Value
            .Delay = txtDelay.Value
            .Description = txtDescrizione.Text
            .Timeout = txtTimeout.Value
            ' Rounds down to an even count and shows it back in the field: 101 becomes (101 \ 2) *
            ' 2 = 100.
            txtMaxByteData.Value = (CInt(txtMaxByteData.Value) \ 2) * 2
            .MaxByteData = txtMaxByteData.Value
            .EnableRefreshTime = chkEnableRefreshTime.Checked
            .RefreshTime = txtRefreshTime.Value
        End With
    End Sub

    ''' <summary>
    ''' Copies every field into the existing connection, name and addressing included; used only
    ''' when the driver is stopped.
    ''' </summary>
    Private Sub fromFrm()
        With mConnessione
            .Name = txtNome.Text
            .Enabled = chkActive.Checked
            .CpuType = cmbCpuType.SelectedIndex
            .HostRemoto = txtRemoteHost.Text
            .PortaRemota = txtRemotePort.IntegerValue
            .Rack = txtRack.ByteValue
            .Slot = txtSlot.ByteValue
            ' Both bytes are set before each assignment, so reusing b carries nothing over from
            ' the previous TSAP.
            Dim b As UInt16
            b.SetLoByte(txtLocalTSAPlo.ByteValue)
            b.SetHiByte(txtLocalTSAPhi.ByteValue)
            .LocalTSAP = b
            b.SetLoByte(txtRemoteTSAPlo.ByteValue)
            b.SetHiByte(txtRemoteTSAPhi.ByteValue)
            .RemoteTSAP = b
            .HostRemoto2 = txtRemoteHost2.Text
            .PortaRemota2 = txtRemotePort2.IntegerValue
            .Rack2 = txtRack2.ByteValue
            .Slot2 = txtSlot2.ByteValue
            b.SetLoByte(txtLocalTSAP2lo.ByteValue)
            b.SetHiByte(txtLocalTSAP2hi.ByteValue)
            .LocalTSAP2 = b
            b.SetLoByte(txtRemoteTSAP2lo.ByteValue)
            b.SetHiByte(txtRemoteTSAP2hi.ByteValue)
            .RemoteTSAP2 = b
            .Timeout = txtTimeout.IntegerValue
            .MaxByteData = txtMaxByteData.IntegerValue
            .RefreshTime = txtRefreshTime.IntegerValue
            .EnableRefreshTime = chkEnableRefreshTime.Checked

            .WatchTime = txtWatchTime.IntegerValue
            .Delay = txtDelay.IntegerValue
            .Description = txtDescrizione.Text
            ' Called last, after all fields are written.
            .CheckVariables()
        End With
    End Sub

    ''' <summary>
    ''' Loads mConnessione into the controls; the change events this raises are cancelled out by
    ''' modifica(False) at the end.
    ''' </summary>
    Private Sub toFrm()
        With mConnessione
            txtNome.Text = .Name
            chkActive.Checked = .Enabled
            txtDescrizione.Text = .Description
            ' Set before rack and slot because the combo handler may force the slot to 1 or 2; the
            ' stored values then overwrite it.
            cmbCpuType.SelectedIndex = .CpuType
            txtRemoteHost.Text = .HostRemoto
            txtRemotePort.Value = .PortaRemota
            txtRack.SetValue(.Rack)
            txtSlot.SetValue(.Slot)

            txtRemoteHost2.Text = .HostRemoto2
            txtRemotePort2.Value = .PortaRemota2
            txtRack2.SetValue(.Rack2)
            txtSlot2.SetValue(.Slot2)

            txtDelay.Value = .Delay
            txtTimeout.SetValue(.Timeout)
            txtWatchTime.SetValue(.WatchTime)
            txtMaxByteData.SetValue(.MaxByteData)
            chkEnableRefreshTime.Checked = .EnableRefreshTime

            txtRefreshTime.SetValue(.RefreshTime)

            ' Last: a change to the fields above runs updateTSAP, which rewrites the TSAP fields.
            txtLocalTSAPlo.SetValue(.LocalTSAP.LoByte)
            txtLocalTSAPhi.SetValue(.LocalTSAP.HiByte)
            txtRemoteTSAPlo.SetValue(.RemoteTSAP.LoByte)
            txtRemoteTSAPhi.SetValue(.RemoteTSAP.HiByte)
            txtLocalTSAP2lo.SetValue(.LocalTSAP2.LoByte)
            txtLocalTSAP2hi.SetValue(.LocalTSAP2.HiByte)
            txtRemoteTSAP2lo.SetValue(.RemoteTSAP2.LoByte)
            txtRemoteTSAP2hi.SetValue(.RemoteTSAP2.HiByte)
        End With
        modifica(False)
        ' Reselects the text of the focused field, so after a scroll typing replaces the shown
        ' value.
        selectText(Me.ActiveControl)
    End Sub

    Private Function getNewConn() As Connessione
        ' Builds a fresh connection from the controls; PortaRemota is parsed from the control's
        ' Text while the other numbers come from IntegerValue or ByteValue.
        Dim c As New Connessione() With {
            .Name = txtNome.Text,
            .Enabled = chkActive.Checked,
            .PortaRemota = CType(txtRemotePort.Text, Integer),
            .HostRemoto = txtRemoteHost.Text,
            .HostRemoto2 = txtRemoteHost2.Text,
            .CpuType = cmbCpuType.SelectedIndex,
            .Rack = txtRack.ByteValue,
            .Slot = txtSlot.ByteValue
        }
        Dim b As UInt16
        b.SetLoByte(txtLocalTSAPlo.ByteValue)
        b.SetHiByte(txtLocalTSAPhi.ByteValue)
        c.LocalTSAP = b
        b.SetLoByte(txtRemoteTSAPlo.ByteValue)
        b.SetHiByte(txtRemoteTSAPhi.ByteValue)
        c.RemoteTSAP = b
        c.PortaRemota2 = txtRemotePort2.IntegerValue
        c.Rack2 = txtRack2.ByteValue
        c.Slot2 = txtSlot2.ByteValue
        b.SetLoByte(txtLocalTSAP2lo.ByteValue)
        b.SetHiByte(txtLocalTSAP2hi.ByteValue)
        c.LocalTSAP2 = b
        b.SetLoByte(txtRemoteTSAP2lo.ByteValue)
        b.SetHiByte(txtRemoteTSAP2hi.ByteValue)
        c.RemoteTSAP2 = b

        c.WatchTime = txtWatchTime.IntegerValue
        c.Delay = txtDelay.IntegerValue
        c.Description = txtDescrizione.Text
        c.Timeout = txtTimeout.IntegerValue
        c.MaxByteData = txtMaxByteData.IntegerValue
        c.EnableRefreshTime = chkEnableRefreshTime.Checked
        c.RefreshTime = txtRefreshTime.IntegerValue
        Return c
    End Function

#Region "Eventi"
    ''' <summary>
    ''' Records the modified state and revalidates. Valid means name and both hosts match their
    ''' patterns and the name is not already in the project.
    ''' </summary>
    Private Sub modifica(ByVal modificato As Boolean)
        If Not mStartup Then
            mModificato = modificato
            Dim isok As Boolean
            isok = txtNome.IsValid AndAlso txtRemoteHost.IsValid AndAlso txtRemoteHost2.IsValid
            If mNuova Then
                isok = isok AndAlso Not mLandadorApplication.Progetto.IsPresent(txtNome.Text)
            Else
                ' Keeping its own name is not a clash; uniqueness is checked only once the name
                ' differs from the stored one.
                If txtNome.Text <> mConnessione.Name Then
                    isok = isok AndAlso Not mLandadorApplication.Progetto.IsPresent(txtNome.Text)
                End If

            End If
            mIsOK = isok
            ' Passes the current index and count so the bar can enable the scroll buttons; index
            ' is -1 while the connection is new.
            NavigationBar.UpdateNavButtons(elementIndex, elementsCount, isok, modificato)
        End If
    End Sub

    Private Sub controlChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
            txtRemotePort.ValueChanged, txtRemotePort2.ValueChanged, _
            txtRack.ValueChanged, txtRack2.ValueChanged, _
            txtSlot.ValueChanged, txtSlot2.ValueChanged, _
            chkActive.CheckedChanged, txtWatchTime.ValueChanged, _
            txtDelay.ValueChanged, txtDescrizione.TextChanged, _
            txtTimeout.ValueChanged, txtMaxByteData.ValueChanged, chkEnableRefreshTime.CheckedChanged, txtRefreshTime.ValueChanged
        ' Any change to these controls, description included, rewrites all eight TSAP fields from
        ' the CPU type, rack and slot; Logo! keeps the TSAP values entered or loaded.
        If cmbCpuType.SelectedIndex <> CpuTypes.Logo Then updateTSAP()
        modifica(True)
    End Sub

    Private Sub cmbCpuType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCpuType.SelectedIndexChanged
        ' S7 1200/1500 forces slot 1; leaving it resets a slot of 1 to 2 and keeps any other slot.
        If cmbCpuType.SelectedIndex = CpuTypes.S7_1200 Then
            txtSlot.Value = 1
            txtSlot2.Value = 1
        Else
            If txtSlot.Value = 1 Then txtSlot.Value = 2
            If txtSlot2.Value = 1 Then txtSlot2.Value = 2
        End If
        ' Rack and slot have no use for S7 200 and Logo!, so they are disabled for both addressing
        ' sets.
        txtSlot.Enabled = Not cmbCpuType.SelectedIndex = CpuTypes.S7_200 AndAlso Not cmbCpuType.SelectedIndex = CpuTypes.Logo
        txtRack.Enabled = txtSlot.Enabled
        txtSlot2.Enabled = txtSlot.Enabled
        txtRack2.Enabled = txtSlot.Enabled

        '300/400, S7200, LOGO
        txtLocalTSAPlo.Enabled = cmbCpuType.SelectedIndex = CpuTypes.Logo
        txtLocalTSAPhi.Enabled = txtLocalTSAPlo.Enabled
        txtRemoteTSAPhi.Enabled = txtLocalTSAPlo.Enabled
        txtRemoteTSAPlo.Enabled = txtLocalTSAPlo.Enabled

        ' Only Logo! lets the user type TSAP bytes; for the other types they follow from
        ' updateTSAP.
        txtLocalTSAP2lo.Enabled = txtLocalTSAPlo.Enabled
        txtLocalTSAP2hi.Enabled = txtLocalTSAPlo.Enabled
        txtRemoteTSAP2hi.Enabled = txtLocalTSAPlo.Enabled
        txtRemoteTSAP2lo.Enabled = txtLocalTSAPlo.Enabled

        ' Recomputes TSAPs for the new type, so switching to Logo! resets them to 2/0 before the
        ' user edits them.
        updateTSAP()
        modifica(True)
    End Sub

    ''' <summary>
    ''' Only marks the form modified, so editing a TSAP byte does not trigger a recomputation that
    ''' would overwrite it.
    ''' </summary>
    Private Sub controlTSAPChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRemoteTSAPlo.ValueChanged, txtRemoteTSAP2lo.ValueChanged, txtLocalTSAPlo.ValueChanged, txtLocalTSAP2lo.ValueChanged, txtLocalTSAPhi.ValueChanged, txtLocalTSAP2hi.ValueChanged, txtRemoteTSAPhi.ValueChanged, txtRemoteTSAP2hi.ValueChanged
        modifica(True)
    End Sub

    ''' <summary>
    ''' Writes all eight TSAP fields for both addressing sets from the CPU type; only the non-S7
    ''' 200, non-Logo! branch depends on rack and slot.
    ''' </summary>
    Private Sub updateTSAP()
        If cmbCpuType.SelectedIndex = CpuTypes.S7_200 Then
            txtLocalTSAPlo.Value = 77
            txtLocalTSAPhi.Value = 87
            txtRemoteTSAPlo.Value = 77
            txtRemoteTSAPhi.Value = 87
            txtLocalTSAP2lo.Value = 77
            txtLocalTSAP2hi.Value = 87
            txtRemoteTSAP2lo.Value = 77
            txtRemoteTSAP2hi.Value = 87
        ElseIf cmbCpuType.SelectedIndex = CpuTypes.Logo Then
            txtLocalTSAPlo.Value = 2
            txtLocalTSAPhi.Value = 0
            txtRemoteTSAPlo.Value = 2
            txtRemoteTSAPhi.Value = 0

            txtLocalTSAP2lo.Value = 2
            txtLocalTSAP2hi.Value = 0
            txtRemoteTSAP2lo.Value = 2
            txtRemoteTSAP2hi.Value = 0
        Else
            txtLocalTSAPlo.Value = 2
            txtLocalTSAPhi.Value = 0
            txtRemoteTSAPlo.Value = 2
            ' Remote high byte is rack * 32 + slot: rack 0 slot 2 gives 2, rack 1 slot 3 gives 35;
            ' Convert.ToByte throws if the result passes 255.
            txtRemoteTSAPhi.Value = Convert.ToByte(txtRack.Value * 2 * 16 + txtSlot.Value)

            txtLocalTSAP2lo.Value = 2
            txtLocalTSAP2hi.Value = 0
            txtRemoteTSAP2lo.Value = 2
            ' Same formula for the second address, using rack2 and slot2.
            txtRemoteTSAP2hi.Value = Convert.ToByte(txtRack2.Value * 2 * 16 + txtSlot2.Value)
        End If
    End Sub

#End Region


#Region "Gestione TextBox"
    Private Sub selectText(ByVal c As Object)
        If c IsNot Nothing Then
            ' Exact type comparison, so only these classes are matched, not other derived
            ' controls; RegExTextBox2 is handled through the TextBox cast.
            If c.GetType Is GetType(TextBox) OrElse c.GetType Is GetType(Landador.Controlli.RegExTextBox2) Then
                CType(c, TextBox).SelectAll()
            ElseIf c.GetType Is GetType(NumericUpDown) Then
                With CType(c, NumericUpDown)
                    .Select(0, .Text.Length)
                End With
            End If
        End If
    End Sub
#End Region

#Region "ScrollButtons"
    Private ReadOnly Property elementsCount As Integer
        Get
            Return mConnessioni.Count
        End Get
    End Property

    Private ReadOnly Property elementIndex As Integer
        Get
            ' IndexOf gives -1 while mConnessione is not in the list, as for a new connection.
            Return mConnessioni.IndexOf(mConnessione)
        End Get
    End Property

    Private Sub frm_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Scrolling by keys only when the current values are valid, and only within 0 to
        ' elementsCount - 1.
        If mIsOK Then
            If e.KeyCode = Keys.PageDown Then
                Dim index As Integer = elementIndex
                If index < elementsCount - 1 Then doScroll(index + 1)
            ElseIf e.KeyCode = Keys.PageUp Then
                Dim index As Integer = elementIndex
                If index > 0 Then doScroll(index - 1)
            End If
        End If
    End Sub

    Private Sub doScroll(ByVal index As Integer)
        ' Pending edits are applied before the next connection replaces them in the controls.
        If mModificato Then applica()
        mConnessione = mConnessioni.Item(index)
        ' The node is fetched so that a later applica updates the tree entry of the connection now
        ' shown.
        mNodoConnessione = mLandadorApplication.FormMain.GetNodoConnessione(mConnessione)
        toFrm()
        controlloPrecedente()
    End Sub

    Private Sub controlloPrecedente()
        ' Clicking a navigation button moves focus to the bar; this hands it back to the field the
        ' user was last in.
        If Me.ActiveControl Is NavigationBar AndAlso mControlloPrec IsNot Nothing Then
            Me.ActiveControl = mControlloPrec
        End If
    End Sub

    Private Sub leaveControl(ByVal sender As Object, ByVal e As EventArgs) Handles txtNome.Leave, txtDescrizione.Leave, txtRemoteHost.Leave, txtRemotePort.Leave, txtWatchTime.Leave, txtDelay.Leave, txtRack.Leave, txtSlot.Leave, txtLocalTSAPhi.Leave, txtLocalTSAPlo.Leave, txtRemoteTSAPlo.Leave, txtRemoteTSAPhi.Leave, txtRefreshTime.Leave, txtMaxByteData.Leave, txtTimeout.Leave, chkEnableRefreshTime.Leave, chkActive.Leave
        ' Only the controls listed in Handles record themselves here.
        mControlloPrec = sender
    End Sub

    ''' <summary>
    ''' Passes the index on without a range check, so callers must only request moves that stay
    ''' within 0 to elementsCount - 1.
    ''' </summary>
    Private Sub performScroll(ByVal type As NavigationBar.PerformScrollType)
        Select Case type
            Case NavigationBar.PerformScrollType.First
                doScroll(0)
            Case NavigationBar.PerformScrollType.Next
                doScroll(elementIndex + 1)
            Case NavigationBar.PerformScrollType.Previous
                doScroll(elementIndex - 1)
            Case NavigationBar.PerformScrollType.Last
                doScroll(elementsCount - 1)
        End Select
    End Sub
#End Region

End Class
End Namespace
