' Options dialog that loads the current project's options into check boxes and combo boxes and
' writes them back when the user applies or confirms. On load, the combo lists are filled first
' and toFrm then selects the stored values. Any change to a watched control sets the modified
' flag, and the navigation bar is refreshed. Applying copies the controls back, clears the form's
' flag and marks the application as modified.
Namespace Finestre
Friend Class frmOpzioni

    Private mIsOK As Boolean
    ''' <summary>
    ''' True after an edit to any watched control; fromForm and toFrm reset it. OK saves only while
    ''' it is set.
    ''' </summary>
    Private mModificato As Boolean

    Dim mLandadorApplication As LandadorApplication
    Dim mEP As New ErrorProvider

    Public Sub New(ByVal ma As LandadorApplication)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mLandadorApplication = ma
    End Sub

    Private Sub NavigationBar_ButtonHelpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonHelpClick
        With mLandadorApplication
            .HTMLHelp.VisualizzaTopic(.HelpPrefix & Me.Tag.ToString, Nothing)
        End With
    End Sub

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' OK writes back only when there are unsaved edits, while Apply always writes back.
        If mModificato Then applica()
        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    Private Sub applica()
        fromForm()
        ' fromForm has just cleared the form's flag, so the pending change is now recorded on the
        ' application instead.
        mLandadorApplication.Modificato = True
    End Sub

    Private Sub fromForm()
        With mLandadorApplication.Progetto.OpzioniProgetto
            .UpdateValueOnlyOnChange = chkUpdateValueOnlyOnChange.Checked
            .UpdateValueAfterWrite = chkUpdateValueAfterWrite.Checked
            .RereadAfterWrite = chkRereadAfterWrite.Checked
            .CloseWithClientConnected = chkCloseWithClientConnected.Checked
            .TimeFormatIsMS = (cmbFormatoTIME.SelectedIndex = 1)    'Se è selezionato l'indice 1 allora è in millisecondi altrimenti il valore di default è "Stringa"
            ' The stored index assumes the combo lists DateTimeFormats in the same order as bound
            ' in frm_Load.
            .DateTimeFormat.Index = cmbDateTimeFormatIndex.SelectedIndex
        End With
        modificato(False)
    End Sub

    Private Sub toFrm()
        With mLandadorApplication.Progetto.OpzioniProgetto
            chkUpdateValueOnlyOnChange.Checked = .UpdateValueOnlyOnChange
            chkRereadAfterWrite.Checked = .RereadAfterWrite
            chkUpdateValueAfterWrite.Checked = .UpdateValueAfterWrite
            chkCloseWithClientConnected.Checked = .CloseWithClientConnected
            ' Index 0 is the string format and 1 is milliseconds, matching the order in which
            ' frm_Load adds the items.
            If .TimeFormatIsMS Then
                cmbFormatoTIME.SelectedIndex = 1
            Else
                cmbFormatoTIME.SelectedIndex = 0
            End If
            cmbDateTimeFormatIndex.SelectedIndex = .DateTimeFormat.Index
        End With
        ' Setting the controls above raises controlChanged, which sets the flag to True. Resetting
        ' it here makes a freshly loaded form count as unchanged.
        modificato(False)
    End Sub

    Private Sub rendering()
        ' Reads Me.Owner, so the form must be shown with an owner. It copies the owner's colour
        ' only when that colour differs from the system default.
        If (Me.Owner.BackColor <> System.Drawing.SystemColors.Control) Then
            Me.BackColor = Me.Owner.BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = AssemblyVersion.Icon
        rendering()
        cmbFormatoTIME.Items.Add(Risorse.TestiS7.FormatoTimeString)
        cmbFormatoTIME.Items.Add(Risorse.TestiS7.FormatoTimeMs)
        Utils.ControlUtils.SetDataSourceCombo(cmbDateTimeFormatIndex, UtilityConfig.Config.DateTimeFormats)
        ' Runs after both combos are filled, so the SelectedIndex values set in toFrm point at
        ' existing items.
        toFrm()
    End Sub

    Private Sub controlChanged(sender As Object, e As System.EventArgs) Handles chkUpdateValueOnlyOnChange.CheckedChanged, chkUpdateValueAfterWrite.CheckedChanged, chkRereadAfterWrite.CheckedChanged, chkCloseWithClientConnected.CheckedChanged, cmbFormatoTIME.SelectedIndexChanged, cmbDateTimeFormatIndex.SelectedIndexChanged

        'Verifico se il controllo è in errore (solo per i controlli RegExTextBox2)
        If TypeOf (sender) Is Controlli.RegExTextBox2 Then
            Dim c2 As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
            If c2.IsValid Then
                mEP.SetError(c2, String.Empty)
            Else
                mEP.SetError(c2, c2.GetErrorMessage)
            End If
        End If

        modificato(True)
    End Sub

    Private Sub modificato(ByVal val As Boolean)

        mModificato = val

        Dim isVal As Boolean = True
        mIsOK = isVal
        ' Passes a validity of True and the modified flag, so the navigation bar's buttons follow
        ' whether there are unsaved edits.
        NavigationBar.UpdateNavButtons(isVal, val)
    End Sub

End Class
End Namespace
