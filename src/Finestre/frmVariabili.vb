' Creates or edits one variable of a connection: it loads the variable into the controls, checks
' the input, and writes it back into the connection's variable list. Choosing an area refills the
' data-type list. The chosen data type then sets the address limits, the bit or length field, the
' scaling limits and the notation label. Every edit goes through modifica, which recomputes the
' validity and modified flags. Those flags gate OK, Apply, Duplicate and paging between variables.
' While the driver runs, applica writes only refresh time, active flag and description into the
' existing object; otherwise it builds a new variable and either appends it or puts it at the old
' position.
Imports Landador.Utils
Imports Landador.Extensions

Namespace Finestre
Friend Class frmVariabili

    ''' <summary>
    ''' Shared by every instance, so a dialog opened later in the same process reopens where the
    ''' last one closed; -1 in both fields means no position has been saved yet.
    ''' </summary>
    Shared mLeft As Integer = -1
    Shared mTop As Integer = -1
    ''' <summary>
    ''' The lines below hold the dialog's working state, filled by the constructor and the event
    ''' handlers.
    ''' </summary>
    Private mLandadorApplication As Landador.LandadorApplication
    Private mConnessione As Landador.Driver.Connessione
    Private mVariabile As Landador.Driver.Variabile
    Private mNodoConnessione As NodoConnessione
    ''' <summary>
    ''' True while the edited variable is not yet in the connection's list; applica clears it after
    ''' the first append.
    ''' </summary>
    Private mNuova As Boolean
    ''' <summary>
    ''' Area code taken from cmbTipo, read by getNotazioneSiemens and used to look up data-type
    ''' rows.
    ''' </summary>
    Private mArea As Integer
    ''' <summary>
    ''' Row for the chosen area and data type; it supplies the address limits and stays Nothing
    ''' until a data type is chosen.
    ''' </summary>
    Private mTipoDato As Landador.Risorse.DefinitionDS.TipoDatiRow
    ''' <summary>
    ''' Prefix of the address tooltip, followed by "min-max" from the data-type row.
    ''' </summary>
    Dim ValAmmessi As String = Landador.Risorse.TestiCommon.ValoriAmmessi
    ''' <summary>
    ''' mModificato means the form differs from the stored variable; mIsOK means the current input
    ''' passes modifica's checks.
    ''' </summary>
    Private mModificato As Boolean
    Private mIsOK As Boolean
    ''' <summary>
    ''' Kept False until the combos are bound in frm_Load, so controlChanged ignores events raised
    ''' while the form is still being built.
    ''' </summary>
    Private mIsInit As Boolean = False
    Private mEP As New ErrorProvider
    ''' <summary>
    ''' Original geometry of the address box, saved at load so the area handler can restore it after
    ''' stretching the box over the hidden DB field.
    ''' </summary>
    Private mTxtIndirizzoLeft As Integer
    Private mTxtIndirizzoWidth As Integer
    ''' <summary>
    ''' Area and data-type tables bound to cmbTipo and cmbTipoDati; the combos show whatever rows
    ''' these tables hold.
    ''' </summary>
    Private mTabellaTipi As New Landador.Risorse.TabDS.ID_NomeDataTable
    Private mTabellaTipoDati As New Landador.Risorse.TabDS.ID_NomeDataTable
    ''' <summary>
    ''' Last control that lost focus, used to give focus back after the navigation bar has taken it.
    ''' </summary>
    Private mControlloPrec As Control


    ''' <summary>
    ''' Passing Nothing as var opens the dialog for a new variable.
    ''' </summary>
    Sub New(ByVal ma As Landador.LandadorApplication, ByVal conn As NodoConnessione, ByVal var As Landador.Driver.Variabile)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        ' Mono's OleDbCommand throws from its finalizer; the two unused commands need none.
        GC.SuppressFinalize(OleDbCommand1) : GC.SuppressFinalize(OleDbCommand2)
        mLandadorApplication = ma
        mNodoConnessione = conn
        mConnessione = mNodoConnessione.Connessione
        mVariabile = var
        mNuova = (var Is Nothing)
        ' Applied before the form is shown, so a saved position replaces the default start
        ' position.
        posizionaFinestra()
    End Sub

    Sub New(ByVal ma As Landador.LandadorApplication, ByVal conn As NodoConnessione)
        Me.New(ma, conn, Nothing)

    End Sub

    Private Sub posizionaFinestra()
        ' With OrElse, the form is placed manually unless both coordinates are still -1.
        If mLeft <> -1 OrElse mTop <> -1 Then
            StartPosition = FormStartPosition.Manual
            Left = mLeft
            Top = mTop
        End If
    End Sub

    Private Sub NavigationBar_ButtonHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonHelpClick
        mLandadorApplication.HTMLHelp.VisualizzaTopic(Me.Tag.ToString, Nothing)
    End Sub
    Private Sub NavigationBar_ButtonOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' OK saves only pending valid edits; invalid or unchanged input is dropped when the dialog
        ' closes.
        If mModificato AndAlso mIsOK Then
            applica()
        End If
        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    ''' <summary>
    ''' Writes the form into the connection, then resets the modified state and notifies the
    ''' connection.
    ''' </summary>
    Private Sub applica()
        ' While the driver runs, the structural fields are disabled, so only the editable
        ' properties are copied into the existing object.
        If mLandadorApplication.DriverAvviato Then
            applicaDriverAvviato()
        Else
            ' A fresh object replaces the old one, rather than having the old object's fields
            ' overwritten.
            Dim v As Driver.Variabile = getNewVar()
            If (mNuova = True) Then
                mVariabile = v
                mConnessione.Variabili.Add(mVariabile)
                mNuova = False
            Else
                Dim nome As String = mVariabile.Name
                ' Remove followed by Insert at the old index keeps the list order, so elementIndex
                ' and navigation still point to the same slot.
                Dim index As Integer = mConnessione.Variabili.IndexOf(mVariabile)
                mConnessione.Variabili.Remove(mVariabile)
                mVariabile = v
                Me.mConnessione.Variabili.Insert(index, mVariabile)
            End If
        End If
        ' Runs after mVariabile is replaced, so modifica's name check and elementIndex use the
        ' stored variable.
        modifica(False)
        Me.mLandadorApplication.Modificato = True
        Me.mConnessione.OnVarChanged(Me.mVariabile)
    End Sub

    Private Sub init()
        'ToolTip per txtRefreshTime
        txtRefreshTime.AddMinMaxToToolTip(TT, New Decimal(System.TimeSpan.FromMilliseconds(0).TotalMilliseconds), New Decimal(System.TimeSpan.FromDays(7).TotalMilliseconds))

        'ToolTip per txtDB
        txtDB.AddMinMaxToToolTip(TT, 1D, 65535D)

        'Scroll della navigationBar
        NavigationBar.PerformScroll = AddressOf performScroll
        txtLength.Maximum = 210
    End Sub

    Private Sub rendering()
        ' Reads Owner without a check, so the form needs an owner when it loads.
        If Owner.BackColor <> SystemColors.Control Then
            Me.BackColor = Owner.BackColor
            tc.BackColor = Me.BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tr As Landador.Risorse.DefinitionDS.TipoDatiRow

        Me.Icon = Landador.AssemblyVersion.Icon
        init()
        rendering()
        ' Saved before any area change can move or resize the box.
        mTxtIndirizzoLeft = Me.txtIndirizzo.Left
        mTxtIndirizzoWidth = Me.txtIndirizzo.Width
        'Allineo la length al bit string
        txtLength.Top = cmbBit.Top

        'set datasource
        ControlUtils.SetDataSourceCombo(Me.cmbTipo, Me.mTabellaTipi)
        ControlUtils.SetDataSourceCombo(Me.cmbTipoDati, Me.mTabellaTipoDati)

        'Carico Tabella tipi
        For Each tr In Landador.modMain.LandadorApplication.Config.TipoDatiFindByIDTipoPLC(0)
            ' Several data-type rows share an area, so each area is added only once.
            If mTabellaTipi.FindByID(tr.IDArea) Is Nothing Then
                mTabellaTipi.AddID_NomeRow(tr.IDArea, tr.ElencoAreaRow.Nome)
            End If
        Next
        ' Set after the combos are bound but before cancella or toFrm fills them, so those fills
        ' update the notation label.
        mIsInit = True

        ' With the driver running, only description, refresh time and the active flag stay
        ' editable, matching what applicaDriverAvviato writes.
        If mLandadorApplication.DriverAvviato Then
            Me.txtNome.Enabled = False
            Me.txtDB.Enabled = False
            Me.txtIndirizzo.Enabled = False
            Me.cmbTipo.Enabled = False
            Me.cmbTipoDati.Enabled = False
            Me.cmbBit.Enabled = False
            Me.btnDuplica.Enabled = False
            Me.txtLength.Enabled = False
            Me.tpScaling.Enabled = False
        End If
        If mConnessione.EnableRefreshTime Then
            Me.txtRefreshTime.BackColor = Color.AliceBlue
        End If
        'Range di valori per scalatura
        Dim limiteScalatura As String
        ' For a neutral UI culture, the parameterless ToString formats with the current culture
        ' instead.
        If System.Globalization.CultureInfo.CurrentUICulture.IsNeutralCulture Then
            limiteScalatura = (-1.7798941929329858E+308).ToString()
        Else
            limiteScalatura = (-1.7798941929329858E+308).ToString(System.Globalization.CultureInfo.CurrentUICulture)
        End If
        Me.txtScaledHigh.MinValue = limiteScalatura
        Me.txtScaledLow.MinValue = limiteScalatura
        If System.Globalization.CultureInfo.CurrentUICulture.IsNeutralCulture Then
            limiteScalatura = (1.7798941929329858E+308).ToString()
        Else
            limiteScalatura = (1.7798941929329858E+308).ToString(System.Globalization.CultureInfo.CurrentUICulture)
        End If
        Me.txtScaledHigh.MaxValue = limiteScalatura
        Me.txtScaledLow.MaxValue = limiteScalatura

        ' A new variable gets the defaults; an existing one is loaded from its fields.
        If mNuova Then
            cancella()
            cmbTipo.SelectedValue = CInt(Landador.Driver.ProtocolArea.DataBlock)
        Else
            toFrm()
        End If
        Me.txtNome.Select()
    End Sub

    ''' <summary>
    ''' Builds the address text from area, block number, data type, address and bit, using the
    ''' current control values.
    ''' </summary>
    Private Function getNotazioneSiemens() As String
        'Notazione internazionale per siemens
        'Parte sempre dall'area
        Dim aNotation As String = String.Empty
        Dim pArea As Landador.Driver.ProtocolArea
        pArea = mArea
        aNotation &= Landador.Driver.DriverProtocollo.ProtocolAreaToString(pArea, mConnessione.CpuType)
        ' The area text appears twice: once before the block number and once after the dot. For
        ' example, area text A, block 5, type text T, address 0 and bit 1 give "A5.AT 0.1".
        If mArea = Landador.Driver.ProtocolArea.DataBlock Then
            aNotation &= txtDB.Value & "." & aNotation
        End If
        ' Without a data type, the text stops after the area (and block).
        If mTipoDato Is Nothing Then
            Return aNotation
        End If
        Dim pProtocolDataType As Landador.Driver.ProtocolDataType
        pProtocolDataType = mTipoDato.IDTipoDati
        Select Case pProtocolDataType
            Case Landador.Driver.ProtocolDataType.TYPE_BOOL
                ' For bit types, the type text is added only inside a data block; in other areas
                ' the address follows the area text directly.
                If mArea = Landador.Driver.ProtocolArea.DataBlock Then
                    aNotation &= Landador.Driver.DriverProtocollo.ProtocolDataTypeToString(pProtocolDataType)
                End If
                aNotation &= " " & txtIndirizzo.Value
                ' The bit number is the combo index, so the combo items must be in bit order
                ' starting at 0.
                aNotation &= "." & Me.cmbBit.SelectedIndex
            Case Else
                ' Counter and timer areas get no type text, only the address.
                If pArea = Landador.Driver.ProtocolArea.Counter OrElse pArea = Landador.Driver.ProtocolArea.Timer Then
                    'Non fa nulla
                Else
                    aNotation &= Landador.Driver.DriverProtocollo.ProtocolDataTypeToString(pProtocolDataType)
                End If
                aNotation &= " " & txtIndirizzo.Value
        End Select
        Return aNotation
    End Function

    ''' <summary>
    ''' Rebuilds the data-type list for the new area, keeping the previous data type when the new
    ''' area offers it.
    ''' </summary>
    Private Sub cmbTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipo.SelectedIndexChanged
        Dim idTipoDato As Integer = -1
        Dim selezionato As Boolean = False
        Dim tr As Landador.Risorse.DefinitionDS.TipoDatiRow

        ' Saved before the table is cleared, because clearing the table changes the combo's
        ' selection.
        If mTipoDato IsNot Nothing Then
            idTipoDato = mTipoDato.IDTipoDati
        End If

        'Svuoto la tabella
        mTabellaTipoDati.Clear()
        mArea = CInt(cmbTipo.SelectedValue)
        If mArea = Landador.Driver.ProtocolArea.DataBlock Then
            txtDB.Visible = True
            lblDB.Visible = True
            lblIndirizzo.Visible = True
            Me.txtIndirizzo.Left = mTxtIndirizzoLeft
            Me.txtIndirizzo.Width = mTxtIndirizzoWidth
        Else
            txtDB.Visible = False
            lblDB.Visible = False
            lblIndirizzo.Visible = False
            ' Without the DB field, the address box starts where the DB field starts and keeps its
            ' right edge. For example, DB left 100, address left 180 and width 60 give left 100
            ' and width 140, so the right edge stays at 240.
            Me.txtIndirizzo.Left = txtDB.Left
            Me.txtIndirizzo.Width = mTxtIndirizzoLeft - txtDB.Left + mTxtIndirizzoWidth
        End If
        'Carico
        For Each tr In mLandadorApplication.Config.TipoDatiFindByIDTipoPLCIDTipoArea(CInt(mConnessione.CpuType), mArea)
            If mTabellaTipoDati.FindByID(tr.IDTipoDati) Is Nothing Then
                mTabellaTipoDati.AddID_NomeRow(tr.IDTipoDati, tr.ElencoTipoDatiRow.Nome)
                If tr.IDTipoDati = idTipoDato Then
                    selezionato = True
                End If
            End If
        Next
        If selezionato Then
            cmbTipoDati.SelectedValue = idTipoDato
            Me.lblNotazioneSiemens.Text = getNotazioneSiemens()
        Else
            ' The handler does not use sender or e, so calling it directly refreshes mTipoDato and
            ' its dependent limits for the new list.
            Me.cmbTipoDati_SelectedIndexChanged(Nothing, Nothing) 'Eseguo a mano la procedura che scatta con la selezione
        End If
        modifica(True)
    End Sub

    Private Sub cmbTipoDati_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTipoDati.SelectedIndexChanged
        ' SelectedValue is Nothing while the list is empty, for example between Clear and the
        ' refill.
        If cmbTipoDati.SelectedValue IsNot Nothing Then
            ' The lookup key also uses mArea, so the area must be set before this runs.
            mTipoDato = mLandadorApplication.Config.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(CInt(cmbTipoDati.SelectedValue), mArea, CInt(mConnessione.CpuType))
            txtIndirizzo.Minimum = New Decimal(mTipoDato.MinAddress)
            txtIndirizzo.Maximum = New Decimal(mTipoDato.MaxAddress)
            TT.SetToolTip(txtIndirizzo, ValAmmessi & mTipoDato.MinAddress & "-" & mTipoDato.MaxAddress)
            ' Runs before the notation is rebuilt, because it resets the bit index that the
            ' notation reads.
            checkBitString()
            Me.lblNotazioneSiemens.Text = getNotazioneSiemens()
            'gestione scaling: faccio compilare all'utente LowRow e HighRow sulla base del TipoDati
            Me.lblDataType.Text = cmbTipoDati.Text
            'Setto la proprieta' della scalatura
            setScaledProperty(CType(cmbTipoDati.SelectedValue, Landador.Driver.ProtocolDataType))
            modifica(True)
        End If
    End Sub

    ''' <summary>
    ''' Clamps the value to the control's range before assigning it, because NumericUpDown.Value
    ''' throws outside Minimum..Maximum. For example, 300 on a 0..255 control becomes 255.
    ''' </summary>
    Private Sub setUpDownValue(ByVal ud As NumericUpDown, ByVal value As Integer)
        Dim newV As New Decimal(value)
        If newV < ud.Minimum Then
            newV = ud.Minimum
        End If
        If newV > ud.Maximum Then
            newV = ud.Maximum
        End If
        ud.Value = newV
    End Sub

    Private Sub checkBitString()
        'Aggiorna le componenti che rappresentano bit o lunghezza
        Select Case mTipoDato.IDTipoDati
            Case Landador.Driver.ProtocolDataType.TYPE_BOOL
                Me.cmbBit.SelectedIndex = 0
                Me.cmbBit.Visible = True
                Me.txtLength.Visible = False
                Me.lblBitString.Visible = True
                Me.lblBitString.Text = "Bit"
            ' The "To" ranges compare the enum's numeric values, so changing the enum's numbering
            ' changes which types show the length field.
            Case Landador.Driver.ProtocolDataType.TYPE_STRING, _
                 Landador.Driver.ProtocolDataType.TYPE_ARRAY_BYTE To Landador.Driver.ProtocolDataType.TYPE_ARRAY_REAL, _
                 Landador.Driver.ProtocolDataType.TYPE_WSTRING To Landador.Driver.ProtocolDataType.TYPE_ARRAY_LREAL
                ' Index -1 means no bit; getNewVar stores it as the variable's Bit.
                Me.cmbBit.SelectedIndex = -1
                Me.cmbBit.Visible = False
                Me.txtLength.Visible = True
                Me.lblBitString.Visible = True
                lblBitString.Text = Landador.Risorse.TestiCommon.Lunghezza
            Case Else
                Me.cmbBit.SelectedIndex = -1
                Me.cmbBit.Visible = False
                Me.txtLength.Visible = False
                Me.lblBitString.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Selecting all the text on entry lets typing replace the whole value.
    ''' </summary>
    Private Sub textbox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtIndirizzo.Enter, txtNome.Enter, txtDescrizione.Enter, txtRefreshTime.Enter

        selectText(sender)
    End Sub

    ''' <summary>
    ''' Remembers the last control left, so controlloPrecedente can return focus to it after a
    ''' navigation-bar click.
    ''' </summary>
    Private Sub ctl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            txtNome.Leave, txtDescrizione.Leave, txtIndirizzo.Leave, txtRefreshTime.Leave, _
            cmbTipoDati.Leave, cmbTipo.Leave, cmbBit.Leave, txtScaledLow.Leave, txtScaledHigh.Leave, _
            txtRowLow.Leave, txtRowHigh.Leave, _
            txtDB.Leave, txtLength.Leave, chkAttivo.Leave, chkScalingEnabled.Leave
        mControlloPrec = DirectCast(sender, Control)
    End Sub

    ''' <summary>
    ''' Stores the position in the shared fields for the next instance.
    ''' </summary>
    Private Sub frm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mLeft = Left
        mTop = Top
    End Sub

    ''' <summary>
    ''' Every handled control is a RegExTextBox2, so the assignment from sender succeeds; an empty
    ''' message clears the error icon.
    ''' </summary>
    Private Sub eventiValidating(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRowHigh.TextChanged, txtScaledHigh.TextChanged, txtRowLow.TextChanged, txtScaledLow.TextChanged, txtNome.TextChanged
        Dim ctl As Landador.Controlli.RegExTextBox2

        ctl = sender
        If ctl.IsValid() Then
            mEP.SetError(ctl, String.Empty)
        Else
            mEP.SetError(ctl, ctl.GetErrorMessage())
        End If
        ' Also fires during cancella and toFrm, which is why toFrm ends with modifica(False).
        modifica(True)
    End Sub

    Private Sub cancella()
        txtNome.Text = String.Empty
        txtDescrizione.Text = String.Empty
        txtIndirizzo.Value = 0
        cmbTipo.SelectedValue = CInt(Landador.Driver.ProtocolArea.DataBlock) ' Integer: Mono matches no item to the enum value
        ' Picks the third entry of whatever list the area change has just loaded.
        cmbTipoDati.SelectedIndex = 2
        cmbBit.SelectedIndex = 0
        txtRefreshTime.Value = 1000
        chkAttivo.Checked = True
        chkScalingEnabled.Checked = False
        ' Default bounds differ for both pairs, so they pass modifica's inequality checks if
        ' scaling is turned on.
        txtRowHigh.Text = "1000"
        txtRowLow.Text = "0"
        txtScaledHigh.Text = "1000"
        txtScaledLow.Text = "0"
    End Sub

    ''' <summary>
    ''' Changes the live object in place; the connection is notified afterwards in applica.
    ''' </summary>
    Private Sub applicaDriverAvviato()
        Dim v As Landador.Driver.Variabile
        v = mVariabile
        v.RefreshTime = Decimal.ToInt32(txtRefreshTime.Value)
        v.Attivo = Me.chkAttivo.Checked
        v.Description = txtDescrizione.Text
    End Sub

    Private Function getNewVar() As Landador.Driver.Variabile
        Dim v As New Landador.Driver.Variabile, myScaling As Landador.Driver.Scaling

        v.Name = txtNome.Text
        v.Tipo = CInt(cmbTipo.SelectedValue)
        v.TipoDati = CInt(cmbTipoDati.SelectedValue)
        ' Integer conversions throw if a control value is outside the target range.
        v.DataBlock = Decimal.ToUInt16(txtDB.Value)
        v.Indirizzo = Decimal.ToInt32(txtIndirizzo.Value)
        ' Equal to -1 for non-bit types, because checkBitString clears the selection.
        v.Bit = cmbBit.SelectedIndex
        v.Length = Decimal.ToInt32(txtLength.Value)
        v.RefreshTime = Decimal.ToInt32(txtRefreshTime.Value)
        v.Attivo = chkAttivo.Checked
        v.Subscribed = False 'Questa e' una variabile in modifica
        v.Description = txtDescrizione.Text
        'Scaling
        myScaling = v.Scaling()
        myScaling.Enabled = chkScalingEnabled.Checked
        ' When scaling is disabled, the four bounds are not read from the form.
        If myScaling.Enabled Then
            ' Parsed with the current culture; the text has already passed the box's own
            ' validation in modifica.
            myScaling.RowHigh = Double.Parse(txtRowHigh.Text)
            myScaling.RowLow = Double.Parse(txtRowLow.Text)
            myScaling.ScaledHigh = Double.Parse(txtScaledHigh.Text)
            myScaling.ScaledLow = Double.Parse(txtScaledLow.Text)
        End If
        myScaling = Nothing
        Return v
    End Function

    Private Sub toFrm()
        Dim v As Landador.Driver.Variabile
        v = mVariabile
        txtNome.Text = v.Name
        ' The area is set first because it reloads the data-type list that the selection below
        ' picks from. The data type comes before address and bit, since its handler sets the
        ' address limits and resets the bit.
        cmbTipo.SelectedValue = v.Tipo
        cmbTipoDati.SelectedValue = v.TipoDati
        ControlExtensions.SetValue(DirectCast(txtDB, NumericUpDown), CInt(v.DataBlock))
        ControlExtensions.SetValue(DirectCast(txtIndirizzo, NumericUpDown), (v.Indirizzo))
        cmbBit.SelectedIndex = v.Bit
        ' Length is set after the data type, because checkBitString decides whether the length
        ' field is visible.
        ControlExtensions.SetValue(DirectCast(txtLength, NumericUpDown), v.Length)
        ControlExtensions.SetValue(DirectCast(txtRefreshTime, NumericUpDown), v.RefreshTime)
        chkAttivo.Checked = v.Attivo
        txtDescrizione.Text = v.Description
        v = Nothing
        Dim myScaling As Landador.Driver.Scaling = mVariabile.Scaling
        ' Set after the data type, because setScaledProperty unchecks scaling for types that do
        ' not support it.
        chkScalingEnabled.Checked = myScaling.Enabled
        Me.txtRowHigh.Text = myScaling.RowHigh.ToString()
        Me.txtRowLow.Text = myScaling.RowLow.ToString()
        Me.txtScaledHigh.Text = myScaling.ScaledHigh.ToString()
        Me.txtScaledLow.Text = myScaling.ScaledLow.ToString()
        myScaling = Nothing
        ' The assignments above raised change handlers that marked the form modified; loading is
        ' not an edit, so the flag is reset here.
        modifica(False)
        selectText(Me.ActiveControl)
        Try
            ' Passes the list position plus one; any exception from the grid is ignored, so
            ' loading the form still completes.
            mLandadorApplication.FormMain.GridSelection(Me.elementIndex + 1)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub controlChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtDescrizione.TextChanged, _
        txtDB.ValueChanged, txtIndirizzo.ValueChanged, txtRefreshTime.ValueChanged, chkAttivo.CheckedChanged, _
        cmbBit.SelectedIndexChanged, chkScalingEnabled.CheckedChanged, txtLength.ValueChanged
        ' Value changes raised before frm_Load finishes binding the combos are ignored.
        If Not mIsInit Then
            Exit Sub
        End If
        Me.lblNotazioneSiemens.Text = getNotazioneSiemens()
        modifica(True)
    End Sub

    ''' <summary>
    ''' Single place that sets the modified and validity flags and refreshes the buttons that depend
    ''' on them.
    ''' </summary>
    Private Sub modifica(ByVal modificato As Boolean)
        mModificato = modificato

        'Valori minimi accettabili
        Dim isOK As Boolean = txtNome.IsValid AndAlso _
            (Not chkScalingEnabled.Checked OrElse (txtScaledHigh.IsValid AndAlso txtScaledLow.IsValid _
             AndAlso txtRowHigh.IsValid AndAlso txtRowLow.IsValid _
             AndAlso txtScaledHigh.Text <> txtScaledLow.Text _
             AndAlso txtRowHigh.Text <> txtRowLow.Text))
        If mNuova Then
            isOK = isOK AndAlso Not mConnessione.IsPresent(txtNome.Text)
        Else
            ' An unchanged name is not checked against the list, so the variable's own entry is
            ' not reported as a duplicate.
            If txtNome.Text <> mVariabile.Name Then
                isOK = isOK AndAlso Not mConnessione.IsPresent(txtNome.Text)
            End If
        End If

        Me.mIsOK = isOK
        ' For a new variable not yet applied, elementIndex is -1.
        NavigationBar.UpdateNavButtons(Me.elementIndex, Me.elementsCount, isOK, modificato)
        ' Duplicating works from the stored variable, so it is offered only when there are no
        ' pending edits, the driver is stopped and the variable already exists.
        btnDuplica.Enabled = isOK AndAlso Not modificato AndAlso Not mLandadorApplication.DriverAvviato AndAlso Not mNuova
    End Sub

    Private Sub selectText(ByVal c As Object)
        If c Is Nothing Then
            Exit Sub
        End If
        ' Checks the exact type, so other subclasses of these controls are not selected.
        If c.GetType Is GetType(TextBox) OrElse c.GetType Is GetType(Landador.Controlli.RegExTextBox2) Then
            CType(c, TextBox).SelectAll()
        ElseIf c.GetType Is GetType(NumericUpDown) Then
            Dim ud As NumericUpDown
            ud = CType(c, NumericUpDown)
            ud.Select(0, ud.Text.Length)
        End If
    End Sub

    Private Sub btnDuplica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDuplica.Click
        Dim newVar As Landador.Driver.Variabile
        newVar = mVariabile.DeepClone()
        ' The copy gets a new name from the connection, so it does not clash with the original.
        newVar.Name = mConnessione.GetUniqueVarName(newVar.Name)
        If mVariabile.IsBit Then ' the clone has no parent yet, so IsBit is read on the source
            ' Bit copies move to the next bit and wrap into the next byte. For example, address 10
            ' bit 7 becomes address 11 bit 0, and bit 3 becomes bit 4.
            If newVar.Bit = 7 Then
                newVar.Bit = 0
                newVar.Indirizzo += 1
            Else
                newVar.Bit += 1
            End If
        Else
            ' Other types are placed right after the original. For example, a 4-byte variable at
            ' 20 is copied to 24.
            newVar.Indirizzo += newVar.NumeroBytes
        End If
        mConnessione.Variabili.Add(newVar)
        'metto la variabile appena creata nella variabile corrente
        mVariabile = newVar
        Landador.modMain.LandadorApplication.FormMain.AggiornaGrids()
        ' The copy was appended, so the last index loads it into the form.
        Me.doScroll(Me.mConnessione.Variabili.Count - 1)
        Me.mConnessione.OnVarChanged(Me.mVariabile)
        Me.txtNome.Focus()
        Me.mLandadorApplication.Modificato = True
    End Sub

    Public ReadOnly Property Variabile() As Landador.Driver.Variabile
        Get
            Return mVariabile
        End Get
    End Property

    ''' <summary>
    ''' Types in the first case cannot be scaled. Numeric types enable scaling and set the raw range
    ''' to the limits of that type.
    ''' </summary>
    Private Sub setScaledProperty(ByVal dt As Landador.Driver.ProtocolDataType)
        'il tipo di dato dt determina quali componenti sono abilitate o disabilitate
        'e soprattutto determina anche il valore massimo-minimo dei box RowHigh e RowLow
        Select Case dt
            Case Landador.Driver.ProtocolDataType.TYPE_BOOL, _
                        Landador.Driver.ProtocolDataType.TYPE_TIME, _
                        Landador.Driver.ProtocolDataType.TYPE_S5TIME, _
                        Landador.Driver.ProtocolDataType.TYPE_CHAR, _
                        Landador.Driver.ProtocolDataType.TYPE_STRING, _
                        Landador.Driver.ProtocolDataType.TYPE_DATE, _
                        Landador.Driver.ProtocolDataType.TYPE_TIME_OF_DAY, _
                        Landador.Driver.ProtocolDataType.TYPE_DATE_AND_TIME, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_BYTE, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_INT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_WORD, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_DINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_DWORD, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_REAL, _
                        Landador.Driver.ProtocolDataType.TYPE_LTIME, _
                        Landador.Driver.ProtocolDataType.TYPE_LTIME_OF_DAY, _
                        Landador.Driver.ProtocolDataType.TYPE_DATE_AND_LTIME, _
                        Landador.Driver.ProtocolDataType.TYPE_DTL, _
                        Landador.Driver.ProtocolDataType.TYPE_WCHAR, _
                        Landador.Driver.ProtocolDataType.TYPE_WSTRING, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_SINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_USINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_UINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_UDINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_LINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_LWORD, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_ULINT, _
                        Landador.Driver.ProtocolDataType.TYPE_ARRAY_LREAL
                chkScalingEnabled.Checked = False
                chkScalingEnabled.Enabled = False
                txtRowHigh.Enabled = False
                txtRowLow.Enabled = False
                txtScaledHigh.Enabled = False
                Me.txtScaledLow.Enabled = False
            Case Else
                chkScalingEnabled.Enabled = True
                txtRowHigh.Enabled = True
                txtRowLow.Enabled = True
                txtScaledHigh.Enabled = True
                Me.txtScaledLow.Enabled = True

                With Me.txtRowHigh
                    ' For example, INT limits raw values to -32768..32767; any type not matched
                    ' below keeps the limits already set.
                    If dt = Landador.Driver.ProtocolDataType.TYPE_INT Then
                        .MinValue = Int16.MinValue.ToString()
                        .MaxValue = Int16.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_BYTE OrElse dt = Landador.Driver.ProtocolDataType.TYPE_USINT Then
                        .MinValue = Byte.MinValue.ToString()
                        .MaxValue = Byte.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_SINT Then
                        .MinValue = SByte.MinValue.ToString()
                        .MaxValue = SByte.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_WORD OrElse dt = Landador.Driver.ProtocolDataType.TYPE_UINT Then
                        .MinValue = UInt16.MinValue.ToString()
                        .MaxValue = UInt16.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_DINT Then
                        .MinValue = Int32.MinValue.ToString()
                        .MaxValue = Int32.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_DWORD OrElse dt = Landador.Driver.ProtocolDataType.TYPE_UDINT Then
                        .MinValue = UInt32.MinValue.ToString()
                        .MaxValue = UInt32.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_LINT Then
                        .MinValue = Int64.MinValue.ToString()
                        .MaxValue = Int64.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_ULINT OrElse dt = Landador.Driver.ProtocolDataType.TYPE_LWORD Then
                        .MinValue = UInt64.MinValue.ToString()
                        .MaxValue = UInt64.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_REAL Then
                        .MinValue = Single.MinValue.ToString()
                        .MaxValue = Single.MaxValue.ToString()
                    ElseIf dt = Landador.Driver.ProtocolDataType.TYPE_LREAL Then
                        .MinValue = Double.MinValue.ToString()
                        .MaxValue = Double.MaxValue.ToString()
                    End If
                    ' The low raw bound shares the high bound's range.
                    Me.txtRowLow.MinValue = .MinValue
                    Me.txtRowLow.MaxValue = .MaxValue
                End With

        End Select
    End Sub

    ''' <summary>
    ''' Ritorna il numero di variabili della connessione
    ''' </summary>
    Private ReadOnly Property elementsCount() As Integer
        Get
            Return mConnessione.Variabili.Count
        End Get
    End Property

    ''' <summary>
    ''' Ritorna la posizione della variabile corrente in connessione
    ''' </summary>
    Private ReadOnly Property elementIndex() As Integer
        Get
            ' Returns -1 while the edited variable is not in the list, for example a new one
            ' before its first apply.
            Return mConnessione.Variabili.IndexOf(mVariabile)
        End Get
    End Property

    Private Sub frm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim itemIndex As Integer

        ' Paging is blocked while the input is invalid, so the user cannot leave a bad edit by
        ' paging away.
        If mIsOK Then
            If e.KeyCode = Keys.PageDown Then
                itemIndex = elementIndex
                ' Bounds checks keep PageDown and PageUp from running past either end of the list.
                If itemIndex < elementsCount - 1 Then
                    Me.doScroll(itemIndex + 1)
                End If
            ElseIf e.KeyCode = Keys.PageUp Then
                itemIndex = elementIndex
                If itemIndex > 0 Then
                    Me.doScroll(itemIndex - 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Valid pending edits are applied before another variable is loaded; with invalid input
    ''' nothing loads, and only focus is restored.
    ''' </summary>
    Private Sub doScroll(ByVal index As Integer)
        If mIsOK Then
            If Me.mModificato Then
                applica()
            End If
            mVariabile = mConnessione.Variabili.Item(index)
            toFrm()
        End If
        controlloPrecedente()
    End Sub

    Private Sub controlloPrecedente()
        ' Clicking the navigation bar takes focus; this returns focus to the field the user was
        ' editing.
        If Me.ActiveControl Is NavigationBar Then
            If mControlloPrec IsNot Nothing Then
                Me.ActiveControl = mControlloPrec
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the same field as ctl_Leave and also covers btnDuplica; for the shared controls both
    ''' handlers store the same sender.
    ''' </summary>
    Private Sub leaveControl(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
           txtNome.Leave, txtDescrizione.Leave, txtIndirizzo.Leave, txtRefreshTime.Leave, _
           cmbTipoDati.Leave, cmbTipo.Leave, cmbBit.Leave, txtScaledLow.Leave, txtScaledHigh.Leave, _
           txtRowLow.Leave, txtRowHigh.Leave, btnDuplica.Leave, _
           txtDB.Leave, txtLength.Leave, chkAttivo.Leave, chkScalingEnabled.Leave

        mControlloPrec = DirectCast(sender, Control)
    End Sub

    Private Sub performScroll(ByVal type As Landador.Controlli.NavigationBar.PerformScrollType)
        Select Case type
            Case Landador.Controlli.NavigationBar.PerformScrollType.First
                Me.doScroll(0)
            Case Landador.Controlli.NavigationBar.PerformScrollType.Next
                ' Next and Previous step relative to the current variable's position in the
                ' connection's list.
                Me.doScroll(Me.elementIndex + 1)
            Case Landador.Controlli.NavigationBar.PerformScrollType.Previous
                Me.doScroll(Me.elementIndex - 1)
            Case Landador.Controlli.NavigationBar.PerformScrollType.Last
                Me.doScroll(Me.elementsCount - 1)

        End Select
    End Sub
End Class
End Namespace
