' Runs a dialog that creates or edits one variable of a PLC connection and can browse through the
' connection's other variables. When the driver is stopped, applying builds a fresh Variabile from
' the controls. A new one is appended to the connection's list, and an existing one is replaced at
' the same list index. When the driver is running, only refresh time, active flag and description
' are written into the existing object. Choosing an area rebuilds the data type list, and the data
' type handler then sets address limits, bit/length visibility, scaling ranges and the address
' notation. modifica recomputes validity after every change, and that result gates OK, navigation
' and duplication.
Imports Landador.Finestre
Imports Landador.Driver
Imports Landador.Utils
Imports Landador.Extensions


Namespace Finestre
Friend Class frmVariabili200
    Private mLandadorApplication As LandadorApplication
    Private mConnessione As Connessione
    ''' <summary>
    ''' The variable shown in the form. It is Nothing for a new variable until the first apply, and
    ''' each apply with the driver stopped replaces it with a newly built object.
    ''' </summary>
    Private mVariabile As Variabile
    Private mNodoConnessione As NodoConnessione
    ''' <summary>
    ''' True from construction until the first apply adds the variable to the connection.
    ''' </summary>
    Private mNuova As Boolean
    ''' <summary>
    ''' The area id taken from cmbTipo. getNotazioneSiemens and the data type lookup both read it,
    ''' so it must be set before the data type handler runs.
    ''' </summary>
    Private mArea As Integer
    ''' <summary>
    ''' The definition row for the current area and data type. It stays Nothing until the data type
    ''' handler first finds a selection.
    ''' </summary>
    Private mTipoDato As Landador.Risorse.DefinitionDS.TipoDatiRow
    Private ValAmmessi As String = Landador.Risorse.TestiCommon.ValoriAmmessi
    ''' <summary>
    ''' mModificato marks unapplied edits and mIsOK holds the last result of modifica. OK, scrolling
    ''' and PageUp/PageDown all depend on these two flags.
    ''' </summary>
    Private mModificato As Boolean
    Private mIsOK As Boolean
    ''' <summary>
    ''' Stays false until frm_Load has filled the area list, so controlChanged ignores change events
    ''' raised while the controls are being set up.
    ''' </summary>
    Private mIsInit As Boolean = False
    Private mEP As New ErrorProvider()
    ''' <summary>
    ''' The last control that lost focus. doScroll uses it to return focus after a navigation button
    ''' took it.
    ''' </summary>
    Private mControlloPrec As System.Windows.Forms.Control
    Private mTabellaTipi As New Landador.Risorse.TabDS.ID_NomeDataTable
    Private mTabellaTipoDati As New Landador.Risorse.TabDS.ID_NomeDataTable
    ''' <summary>
    ''' Shared by all instances, so the next dialog opens where the last one closed. A value of -1
    ''' in both fields means no dialog has been closed yet.
    ''' </summary>
    Private Shared mLeft As Integer = -1
    Private Shared mTop As Integer = -1

    ''' <summary>
    ''' Passing Nothing as var opens the form in creation mode.
    ''' </summary>
    Public Sub New(ByVal ma As LandadorApplication, ByVal conn As NodoConnessione, ByVal var As Variabile)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Mono's OleDbCommand throws from its finalizer; the two unused commands need none.
        GC.SuppressFinalize(OleDbCommand1) : GC.SuppressFinalize(OleDbCommand2)
        mLandadorApplication = ma
        mNodoConnessione = conn
        ' The connection supplies the variable list, name uniqueness checks and the CPU type for
        ' the data type lookup.
        mConnessione = mNodoConnessione.Connessione
        mVariabile = var
        mNuova = (var Is Nothing)
        posizionaFinestra()
    End Sub

    Public Sub New(ByVal ma As LandadorApplication, ByVal conn As NodoConnessione)
        Me.new(ma, conn, Nothing)
    End Sub

    Private Sub posizionaFinestra()
        ' A manual position is used only after a previous instance stored its coordinates on
        ' closing; otherwise the designer's start position applies.
        If mLeft <> -1 OrElse mTop <> -1 Then
            StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Left = mLeft
            Top = mTop
        End If
    End Sub

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' Apply runs only when there are edits and validation passed, and the form closes either
        ' way, so invalid edits are discarded.
        If mModificato AndAlso mIsOK Then
            applica()
        End If
        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    ''' <summary>
    ''' Writes the controls back into the connection and then marks the form as clean. It also flags
    ''' the application as modified and notifies the connection, passing whichever object is now
    ''' current.
    ''' </summary>
    Private Sub applica()
        If mLandadorApplication.DriverAvviato Then
            applicaDriverAvviato()
        Else
            Dim v As Variabile = getNewVar()
            If mNuova Then
                mVariabile = v
                mConnessione.Variabili.Add(mVariabile)
                mNuova = False
            Else
                Dim oldName As String = mVariabile.Name
                ' The index is read before Remove so that Insert puts the replacement back in the
                ' same slot. For example, the item at index 3 of 5 is removed, leaving 4 items,
                ' and the new object is inserted again at 3, so elementIndex stays stable.
                Dim index As Integer = mConnessione.Variabili.IndexOf(mVariabile)
                mConnessione.Variabili.Remove(mVariabile)
                mVariabile = v
                mConnessione.Variabili.Insert(index, mVariabile)
            End If
        End If
        ' Clears the dirty flag and recomputes validity for the object that was just stored.
        modifica(False)
        mLandadorApplication.Modificato = True
        mConnessione.OnVarChanged(mVariabile)
    End Sub

    Private Sub init()
        txtRefreshTime.AddMinMaxToToolTip(TT, Variabile.RefreshTimeMin, Variabile.RefreshTimeMax)
        ' Navigation bar buttons call back into performScroll, which moves through the variable
        ' list.
        NavigationBar.PerformScroll = AddressOf performScroll
    End Sub

    Private Sub rendering()
        ' Copies the owner's background only when the owner is not on the system default. This
        ' reads Owner, so the form must be shown with an owner.
        If Owner.BackColor <> System.Drawing.SystemColors.Control Then
            BackColor = Owner.BackColor
            tc.BackColor = BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = AssemblyVersion.Icon
        init()
        rendering()
        ' The bit combo and the length box share one spot, because checkBitString shows at most
        ' one of them.
        txtLength.Top = cmbBit.Top
        SetDataSourceCombo(cmbTipo, mTabellaTipi)
        SetDataSourceCombo(cmbTipoDati, mTabellaTipoDati)
        ' Several data type rows share an area, so each area is added once, keyed by IDArea.
        For Each td As Risorse.DefinitionDS.TipoDatiRow In modMain.LandadorApplication.Config.TipoDatiFindByIDTipoPLC(0)
            If mTabellaTipi.FindByID(td.IDArea) Is Nothing Then
                mTabellaTipi.AddID_NomeRow(td.IDArea, td.ElencoAreaRow.Nome)
            End If
        Next

        mIsInit = True
        ' Called directly once mIsInit is set, so that the data type list is built for the initial
        ' area selection.
        cmbTipo_SelectedIndexChanged(Nothing, Nothing)

        ' With the driver running, the fields that define the variable's identity and address are
        ' locked. applicaDriverAvviato writes back only refresh time, active flag and description.
        If mLandadorApplication.DriverAvviato Then
            txtNome.Enabled = False
            txtIndirizzo.Enabled = False
            cmbTipo.Enabled = False
            cmbTipoDati.Enabled = False
            cmbBit.Enabled = False
            btnDuplica.Enabled = False
            tpScaling.Enabled = False
        End If

        ' The colour marks the refresh time when the connection's EnableRefreshTime is set.
        If mConnessione.EnableRefreshTime Then
            txtRefreshTime.BackColor = System.Drawing.Color.AliceBlue
        End If

        Dim minValue As String
        ' Formats with the current UI culture only when it is a specific culture; a neutral
        ' culture falls back to plain ToString.
        If System.Globalization.CultureInfo.CurrentUICulture.IsNeutralCulture Then
            minValue = (-1.7798941929329858E+308).ToString()
        Else
            minValue = (-1.7798941929329858E+308).ToString(System.Globalization.CultureInfo.CurrentUICulture)
        End If
        txtScaledHigh.MinValue = minValue
        txtScaledLow.MinValue = minValue

        Dim maxValue As String
        If System.Globalization.CultureInfo.CurrentUICulture.IsNeutralCulture Then
            maxValue = (1.7798941929329858E+308).ToString()
        Else
            maxValue = (1.7798941929329858E+308).ToString(System.Globalization.CultureInfo.CurrentUICulture)
        End If
        txtScaledHigh.MaxValue = maxValue
        txtScaledLow.MaxValue = maxValue


        ' A new variable starts from defaults; an existing one is loaded into the controls.
        If mNuova Then
            cancella()
            ' valori di default
            cmbTipo.SelectedValue = CInt(ProtocolArea.DataBlock)
        Else
            toFrm()
        End If
        txtNome.Select()
    End Sub

    Private Function getNotazioneSiemens() As String
        Dim str As String = String.Empty

        Dim area As ProtocolArea = CType(mArea, ProtocolArea)
        str += DriverProtocollo.ProtocolAreaToString(area, CpuTypes.S7_200)
        ' Before any data type has been resolved, the label holds only the area text.
        If mTipoDato Is Nothing Then
            Return str
        End If
        Dim tipoDato As ProtocolDataType = CType(mTipoDato.IDTipoDati, ProtocolDataType)
        ' TYPE_BOOL is the bit type shown with cmbBit. The result has the form area, data type
        ' text, address and ".bit", and only the DataBlock area adds the data type text here.
        If tipoDato = ProtocolDataType.TYPE_BOOL Then
            If mArea = ProtocolArea.DataBlock Then
                str += DriverProtocollo.ProtocolDataTypeToString(tipoDato)
            End If
            str += " " + CStr(txtIndirizzo.Value)
            ' Reads cmbBit.SelectedIndex, which checkBitString has just reset for the current data
            ' type.
            str += "." + CStr(cmbBit.SelectedIndex)
        Else
            ' Counter and timer addresses carry no data type text, so they show only the area and
            ' the address.
            If area <> ProtocolArea.Counter AndAlso area <> ProtocolArea.Timer Then
                str += DriverProtocollo.ProtocolDataTypeToString(tipoDato)
            End If
            str += " " + CStr(txtIndirizzo.Value)
        End If
        Return str
    End Function

    Private Sub cmbTipo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipo.SelectedIndexChanged
        ' Remembers the previous data type so it stays selected when the new area also offers it.
        ' For example, moving from an area with types 1 and 2 to one with 2 and 3 keeps type 2.
        Dim idTipoDato As Integer = -1
        If Not mTipoDato Is Nothing Then
            idTipoDato = mTipoDato.IDTipoDati
        End If

        Dim trovato As Boolean = False

        mTabellaTipoDati.Clear()
        ' Set before the lookup, because both the type list and the data type handler depend on
        ' the new area.
        mArea = CInt(cmbTipo.SelectedValue)
        For Each td As Risorse.DefinitionDS.TipoDatiRow In mLandadorApplication.Config.TipoDatiFindByIDTipoPLCIDTipoArea(CInt(mConnessione.CpuType), mArea)
            If mTabellaTipoDati.FindByID(td.IDTipoDati) Is Nothing Then
                mTabellaTipoDati.AddID_NomeRow(td.IDTipoDati, td.ElencoTipoDatiRow.Nome)
                If td.IDTipoDati = idTipoDato Then
                    trovato = True
                End If
            End If
        Next
        If trovato Then
            ' Setting SelectedValue raises the data type handler when the index changes. The
            ' notation is refreshed here as well, for the case where the index stays the same.
            cmbTipoDati.SelectedValue = idTipoDato
            lblNotazioneSiemens.Text = getNotazioneSiemens()
        Else
            ' When the old type is not offered, the handler is called directly so limits and
            ' visibility follow whatever the rebuilt list now selects.
            cmbTipoDati_SelectedIndexChanged(Nothing, Nothing)
        End If
        modifica(True)
    End Sub

    Private Sub cmbTipoDati_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoDati.SelectedIndexChanged
        ' With an empty list there is no selection, and mTipoDato keeps its previous row.
        If cmbTipoDati.SelectedValue Is Nothing Then Return
        mTipoDato = mLandadorApplication.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(CInt(cmbTipoDati.SelectedValue), mArea, CpuTypes.S7_200)
        ' Sets the allowed address range for the chosen area and type; setUpDownValue later clamps
        ' loaded addresses into it.
        txtIndirizzo.Minimum = mTipoDato.MinAddress
        txtIndirizzo.Maximum = mTipoDato.MaxAddress
        ' The tooltip text joins the allowed range. For example, a minimum of 0 and a maximum of
        ' 1023 produce the prefix followed by "0-1023".
        TT.SetToolTip(txtIndirizzo, ValAmmessi + CStr(mTipoDato.MinAddress) + "-" + CStr(mTipoDato.MaxAddress))
        checkBitString() ' Deve stare prima di getNotazioneSiemens()
        lblNotazioneSiemens.Text = getNotazioneSiemens()
        lblDataType.Text = cmbTipoDati.Text
        ' Scaling is allowed only for numeric types, and their raw limits depend on the type.
        setScaledProperty(CType(cmbTipoDati.SelectedValue, ProtocolDataType))
        modifica(True)
    End Sub

    ''' <summary>
    ''' Clamps before assigning, because NumericUpDown.Value throws when given a value outside
    ''' Minimum..Maximum. For example, with Maximum 100, a stored 250 loads as 100.
    ''' </summary>
    Private Sub setUpDownValue(ByVal ud As NumericUpDown, ByVal value As Integer)
        Dim v As Decimal = value
        If value < ud.Minimum Then
            v = ud.Minimum
        End If
        If value > ud.Maximum Then
            v = ud.Maximum
        End If
        ud.Value = v
    End Sub

    Private Sub checkBitString()
        ' Gestione visibilita controlli
        Select Case mTipoDato.IDTipoDati
            Case ProtocolDataType.TYPE_BOOL
                cmbBit.SelectedIndex = 0
                cmbBit.Visible = True
                txtLength.Visible = False
                lblBitString.Visible = True
                lblBitString.Text = "Bit"
            ' The ranges rely on the enum's numeric order, so any value lying between the bounds
            ' counts as an array.
            Case ProtocolDataType.TYPE_STRING, ProtocolDataType.TYPE_ARRAY_BYTE To ProtocolDataType.TYPE_ARRAY_REAL, _
                 ProtocolDataType.TYPE_WSTRING To ProtocolDataType.TYPE_ARRAY_LREAL
                cmbBit.SelectedIndex = -1
                cmbBit.Visible = False
                txtLength.Visible = True
                lblBitString.Visible = True
                lblBitString.Text = Risorse.TestiCommon.Lunghezza
            Case Else
                cmbBit.SelectedIndex = -1
                cmbBit.Visible = False
                txtLength.Visible = False
                lblBitString.Visible = False
        End Select
    End Sub

    Private Sub textbox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDescrizione.Enter, txtIndirizzo.Enter, txtNome.Enter, txtRefreshTime.Enter
        ' Selects the whole contents so typing replaces the old value.
        selectText(sender)
    End Sub

    Private Sub ctl_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNome.Leave, cmbTipo.Leave, chkAttivo.Leave, txtDescrizione.Leave, txtIndirizzo.Leave, txtRefreshTime.Leave, txtScaledHigh.Leave, txtScaledLow.Leave, txtRowHigh.Leave, txtRowLow.Leave, chkScalingEnabled.Leave, cmbBit.Leave, txtLength.Leave, cmbTipoDati.Leave
        ' Remembers the control losing focus so doScroll can hand focus back after a button click.
        mControlloPrec = CType(sender, System.Windows.Forms.Control)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonHelpClick
        mLandadorApplication.HTMLHelp.VisualizzaTopic(Tag.ToString(), Nothing)
    End Sub

    Private Sub frm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Saves the position into the shared fields for the next instance.
        mLeft = Left
        mTop = Top
    End Sub

    ''' <summary>
    ''' Shows or clears the error icon beside a pattern-checked box as its text changes, then
    ''' revalidates the whole form.
    ''' </summary>
    Private Sub eventiValidating(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNome.TextChanged, txtScaledLow.TextChanged, txtScaledHigh.TextChanged, txtRowLow.TextChanged, txtRowHigh.TextChanged
        Dim t As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
        If t.IsValid Then
            mEP.SetError(t, String.Empty)
        Else
            mEP.SetError(t, t.GetErrorMessage())
        End If
        modifica(True)
    End Sub

    ''' <summary>
    ''' Defaults for a new variable: DataBlock area, the third entry of the data type list, bit 0, a
    ''' refresh time of 1000, active, and scaling off with ranges 0–1000.
    ''' </summary>
    Private Sub cancella()
        txtNome.Text = String.Empty
        txtDescrizione.Text = String.Empty
        txtIndirizzo.Value = 0
        cmbTipo.SelectedValue = CInt(ProtocolArea.DataBlock) ' Integer: Mono matches no item to the enum value
        cmbTipoDati.SelectedIndex = 2
        cmbBit.SelectedIndex = 0
        txtRefreshTime.Value = 1000
        chkAttivo.Checked = True
        chkScalingEnabled.Checked = False
        txtRowHigh.Text = "1000"
        txtRowLow.Text = "0"
        txtScaledHigh.Text = "1000"
        txtScaledLow.Text = "0"
    End Sub

    ''' <summary>
    ''' Changes the existing object in place instead of replacing it, so its position in the list
    ''' and any holders of the reference are unaffected.
    ''' </summary>
    Private Sub applicaDriverAvviato()
        With mVariabile
            .RefreshTime = Decimal.ToInt32(txtRefreshTime.Value)
            .Attivo = chkAttivo.Checked
            .Description = txtDescrizione.Text
        End With
    End Sub

    ''' <summary>
    ''' Builds a detached variable from the controls. Bit is -1 when the bit combo has been reset
    ''' for a non-BOOL type, and DataBlock is fixed at 1.
    ''' </summary>
    Private Function getNewVar() As Variabile
        Dim v As New Variabile
        With v
            .Name = txtNome.Text
            .Tipo = CInt(cmbTipo.SelectedValue)
            .TipoDati = CInt(cmbTipoDati.SelectedValue)
            .DataBlock = 1
            .Indirizzo = Decimal.ToInt32(txtIndirizzo.Value)
            .Bit = cmbBit.SelectedIndex
            .Length = Decimal.ToInt32(txtLength.Value)
            .RefreshTime = Decimal.ToInt32(txtRefreshTime.Value)
            .Attivo = chkAttivo.Checked
            .Subscribed = False
            .Description = txtDescrizione.Text
            With .Scaling
                .Enabled = chkScalingEnabled.Checked
                ' The four limits are parsed only when scaling is on; Double.Parse uses the
                ' current culture, matching the text written by toFrm.
                If .Enabled Then
                    .RowHigh = Double.Parse(txtRowHigh.Text)
                    .RowLow = Double.Parse(txtRowLow.Text)
                    .ScaledHigh = Double.Parse(txtScaledHigh.Text)
                    .ScaledLow = Double.Parse(txtScaledLow.Text)
                End If
            End With
        End With
        Return v
    End Function

    Private Sub toFrm()
        With mVariabile
            txtNome.Text = .Name
            ' The area is set first because its handler rebuilds the data type list, then the
            ' data type, whose handler sets the address limits and resets the bit that the
            ' following lines load.
            cmbTipo.SelectedValue = .Tipo
            cmbTipoDati.SelectedValue = .TipoDati
            ' The address is clamped to the limits that the data type handler set just before.
            setUpDownValue(txtIndirizzo, .Indirizzo)
            cmbBit.SelectedIndex = .Bit
            setUpDownValue(txtLength, .Length)
            setUpDownValue(txtRefreshTime, .RefreshTime)
            chkAttivo.Checked = .Attivo
            txtDescrizione.Text = .Description
        End With
        With mVariabile.Scaling
            chkScalingEnabled.Checked = .Enabled
            txtRowHigh.Text = .RowHigh.ToString()
            txtRowLow.Text = .RowLow.ToString()
            txtScaledHigh.Text = .ScaledHigh.ToString()
            txtScaledLow.Text = .ScaledLow.ToString()
        End With
        ' Loading the controls raises change events that mark the form dirty, so the flag is reset
        ' once loading is done.
        modifica(False)
        selectText(ActiveControl)
    End Sub

    Private Sub controlChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAttivo.CheckedChanged, txtDescrizione.TextChanged, txtIndirizzo.ValueChanged, cmbBit.SelectedIndexChanged, txtRefreshTime.ValueChanged, chkScalingEnabled.CheckedChanged, txtLength.ValueChanged
        If mIsInit Then
            lblNotazioneSiemens.Text = getNotazioneSiemens()
            modifica(True)
        End If
    End Sub

    ''' <summary>
    ''' A valid form needs a valid name, a name not already in the connection (unless it is
    ''' unchanged), and, when scaling is on, four valid limits where high differs from low. The
    ''' comparison is on text, so "1000" against "1000" fails while "10" against "10.0" passes.
    ''' </summary>
    Private Sub modifica(ByVal modificato As Boolean)
        mModificato = modificato
        Dim ok As Boolean = txtNome.IsValid AndAlso (Not chkScalingEnabled.Checked OrElse (txtScaledHigh.IsValid AndAlso txtScaledLow.IsValid AndAlso txtRowHigh.IsValid AndAlso txtRowLow.IsValid AndAlso txtScaledHigh.Text <> txtScaledLow.Text AndAlso txtRowHigh.Text <> txtRowLow.Text))
        If mNuova Then
            ok = ok AndAlso Not mConnessione.IsPresent(txtNome.Text)
        Else
            If txtNome.Text <> mVariabile.Name Then
                ok = ok AndAlso Not mConnessione.IsPresent(txtNome.Text)
            End If
        End If
        mIsOK = ok
        NavigationBar.UpdateNavButtons(elementIndex, elementsCount, ok, modificato)
        ' Duplication needs a stored, unmodified, valid variable while the driver is stopped.
        btnDuplica.Enabled = ok AndAlso Not modificato AndAlso Not mLandadorApplication.DriverAvviato AndAlso Not mNuova
    End Sub

    Private Sub selectText(ByVal c As Object)
        If c Is Nothing Then
            Return
        End If
        ' Matches exact types only, so subclasses of TextBox other than RegExTextBox2 are not
        ' selected.
        If c.GetType() Is GetType(TextBox) OrElse c.GetType() Is GetType(Controlli.RegExTextBox2) Then
            CType(c, TextBox).SelectAll()
        ElseIf c.GetType() Is GetType(NumericUpDown) Then
            With CType(c, NumericUpDown)
                .Select(0, .Text.Length)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Adds a copy of the current variable under a unique name at the next address and shows it.
    ''' The button is enabled only when nothing is modified, so doScroll applies nothing before
    ''' loading the copy.
    ''' </summary>
    Private Sub btnDuplica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplica.Click
        Dim var As Variabile = mVariabile.DeepClone()
        var.Name = mConnessione.GetUniqueVarName(var.Name)
        If mVariabile.IsBit Then ' the clone has no parent yet, so IsBit is read on the source
            ' Bit points move to the next bit and wrap to bit 0 of the next address, e.g. 10.7
            ' becomes 11.0 and 10.3 becomes 10.4. Other points advance the address by the NumElem
            ' of their data type.
            If var.Bit = 7 Then
                var.Bit = 0
                var.Indirizzo += 1
            Else
                var.Bit += 1
            End If
        Else
            ' Non-bit points advance by NumElem of their data type. For example, address 20 with
            ' NumElem 4 becomes 24.
            var.Indirizzo += mLandadorApplication.Config.Definition.ElencoTipoDati.FindByID(var.TipoDati).NumElem
        End If
        mConnessione.Variabili.Add(var)
        mVariabile = var
        ' The clone is the last item, so scrolling to Count - 1 loads it into the form.
        doScroll(mConnessione.Variabili.Count - 1)
        mConnessione.OnVarChanged(mVariabile)
        txtNome.Focus()
        mLandadorApplication.Modificato = True
    End Sub

    ''' <summary>
    ''' Returns the currently shown variable, which is Nothing for a new variable that was never
    ''' applied.
    ''' </summary>
    Public ReadOnly Property Variabile() As Variabile
        Get
            Return mVariabile
        End Get
    End Property

    Private Sub setScaledProperty(ByVal dt As ProtocolDataType)
        ' Non-numeric types turn scaling off and lock its fields. Numeric types unlock them and
        ' take the raw limits from the matching .NET type range, and RowLow copies RowHigh's
        ' limits.
        Select Case dt
            Case ProtocolDataType.TYPE_BOOL, ProtocolDataType.TYPE_TIME, _
                 ProtocolDataType.TYPE_S5TIME, ProtocolDataType.TYPE_CHAR, _
                 ProtocolDataType.TYPE_STRING, ProtocolDataType.TYPE_DATE, _
                 ProtocolDataType.TYPE_TIME_OF_DAY, ProtocolDataType.TYPE_DATE_AND_TIME, _
                 ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_ARRAY_INT, _
                 ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_DINT, _
                 ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_REAL, _
                 ProtocolDataType.TYPE_LTIME, ProtocolDataType.TYPE_LTIME_OF_DAY, _
                 ProtocolDataType.TYPE_DATE_AND_LTIME, ProtocolDataType.TYPE_DTL, _
                 ProtocolDataType.TYPE_WCHAR, ProtocolDataType.TYPE_WSTRING, _
                 ProtocolDataType.TYPE_ARRAY_SINT, ProtocolDataType.TYPE_ARRAY_USINT, _
                 ProtocolDataType.TYPE_ARRAY_UINT, ProtocolDataType.TYPE_ARRAY_UDINT, _
                 ProtocolDataType.TYPE_ARRAY_LINT, ProtocolDataType.TYPE_ARRAY_LWORD, _
                 ProtocolDataType.TYPE_ARRAY_ULINT, ProtocolDataType.TYPE_ARRAY_LREAL
                chkScalingEnabled.Checked = False
                chkScalingEnabled.Enabled = False
                txtRowHigh.Enabled = False
                txtRowLow.Enabled = False
                txtScaledHigh.Enabled = False
                txtScaledLow.Enabled = False
            Case Else
                chkScalingEnabled.Enabled = True
                txtRowHigh.Enabled = True
                txtRowLow.Enabled = True
                txtScaledHigh.Enabled = True
                txtScaledLow.Enabled = True

                With txtRowHigh
                    ' For example, INT allows -32768 to 32767 as raw limits, and BYTE or USINT
                    ' allows 0 to 255.
                    If dt = ProtocolDataType.TYPE_INT Then
                        .MinValue = System.Int16.MinValue.ToString()
                        .MaxValue = System.Int16.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_BYTE OrElse dt = ProtocolDataType.TYPE_USINT Then
                        .MinValue = System.Byte.MinValue.ToString()
                        .MaxValue = System.Byte.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_SINT Then
                        .MinValue = System.SByte.MinValue.ToString()
                        .MaxValue = System.SByte.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_WORD OrElse dt = ProtocolDataType.TYPE_UINT Then
                        .MinValue = System.UInt16.MinValue.ToString()
                        .MaxValue = System.UInt16.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_DINT Then
                        .MinValue = System.Int32.MinValue.ToString()
                        .MaxValue = System.Int32.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_DWORD OrElse dt = ProtocolDataType.TYPE_UDINT Then
                        .MinValue = System.UInt32.MinValue.ToString()
                        .MaxValue = System.UInt32.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_LINT Then
                        .MinValue = System.Int64.MinValue.ToString()
                        .MaxValue = System.Int64.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_ULINT OrElse dt = ProtocolDataType.TYPE_LWORD Then
                        .MinValue = System.UInt64.MinValue.ToString()
                        .MaxValue = System.UInt64.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_REAL Then
                        .MinValue = System.Single.MinValue.ToString()
                        .MaxValue = System.Single.MaxValue.ToString()
                    ElseIf dt = ProtocolDataType.TYPE_LREAL Then
                        .MinValue = System.Double.MinValue.ToString()
                        .MaxValue = System.Double.MaxValue.ToString()
                    End If
                    txtRowLow.MinValue = .MinValue
                    txtRowLow.MaxValue = .MaxValue
                End With
        End Select
    End Sub

    Private ReadOnly Property elementsCount() As Integer
        Get
            Return mConnessione.Variabili.Count
        End Get
    End Property

    Private ReadOnly Property elementIndex() As Integer
        Get
            ' Gives -1 while a new variable is not yet in the list.
            Return mConnessione.Variabili.IndexOf(mVariabile)
        End Get
    End Property

    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' No paging while the form is invalid, so edits are never lost silently; the bounds checks
        ' keep the index within the list.
        If Not mIsOK Then
            Exit Sub
        End If
        If e.KeyCode = Windows.Forms.Keys.PageDown Then
            Dim index As Integer = elementIndex
            If index < elementsCount - 1 Then
                doScroll(index + 1)
            End If
        ElseIf e.KeyCode = Windows.Forms.Keys.PageUp Then
            Dim index As Integer = elementIndex
            If index > 0 Then
                doScroll(index - 1)
            End If
        End If
    End Sub

    Private Sub doScroll(ByVal index As Integer)
        ' Pending edits are applied before moving. If the form is invalid, nothing moves and only
        ' focus handling runs.
        If mIsOK Then
            If mModificato Then
                applica()
            End If
            mVariabile = mConnessione.Variabili(index)
            toFrm()
        End If
        ' Clearing and restoring the active control enters it again, so textbox_Enter selects the
        ' newly loaded text. When a button has focus, focus goes back to the last control that was
        ' left.
        If Not ActiveControl.GetType() Is GetType(Button) Then
            Dim c As System.Windows.Forms.Control = ActiveControl
            ActiveControl = Nothing
            ActiveControl = c
            Return
        End If
        If Not mControlloPrec Is Nothing Then
            ActiveControl = mControlloPrec
        End If
    End Sub

    ''' <summary>
    ''' Maps navigation bar commands to list indices; Next and Prev are taken relative to the
    ''' current variable's index.
    ''' </summary>
    Private Sub performScroll(ByVal type As Landador.Controlli.NavigationBar.PerformScrollType)
        Select Case type
            Case Controlli.NavigationBar.PerformScrollType.First
                doScroll(0)
            Case Controlli.NavigationBar.PerformScrollType.Next
                doScroll(elementIndex + 1)
            Case Controlli.NavigationBar.PerformScrollType.Prev
                doScroll(elementIndex - 1)
            Case Controlli.NavigationBar.PerformScrollType.Last
                doScroll(elementsCount - 1)
        End Select
    End Sub

End Class
End Namespace
