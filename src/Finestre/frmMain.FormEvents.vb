' Main-window partial that sets up the form, keeps its menus in step with the driver state and the
' current selection, and handles the commands for closing the window, changing language, importing
' variables, opening the Modbus and database windows, and saving or loading variable values. The
' menu state follows a single path: aggiornaMenu sets the items that depend only on whether the
' driver is running, then calls aggiornaMenuEdit, which adds the selection and clipboard rules.
' The focus and menu-opening events rerun aggiornaMenuEdit. Closing saves the application settings
' and then either exits at once or stops the driver first. Value files are per connection: the
' path last saved is kept on the connection, so the quick save and quick load commands can reuse
' it.
Imports System.ComponentModel
Imports System.IO
Imports Landador.Utils
Imports Landador.ModbusUI
Imports Landador.S7Project
Imports Landador.S7Project.ProjectFiles
Imports Landador.S7Project.SourceFiles
Imports Landador.Database
Imports Landador.Database.Finestre
Imports Landador.S7Project.Variable
Imports Landador.Extensions
Imports Landador.Configurazione
Imports Landador.Risorse

Namespace Finestre
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ILandadorFormMain

#Region " Init "

    ''' <summary>
    ''' inizializzazione form e componenti aggiuntivi
    ''' </summary>
    Private Sub init()
        'componenti aggiuntivi
        Me.Icon = AssemblyVersion.Icon
        ' The tray icon reuses the form icon, and the icon is also stored under the key AppIcon so
        ' menu items can refer to it by name (the About item does this in setLanguage).
        NI.Icon = Me.Icon
        MyImageList1.ImageList.Images.Add("AppIcon", Me.Icon)
        slVer.Text = App.VersioneFormattata

        'testi
        SetText()

        'descrizione applicazione
        NI.Text = String.Concat(App.Descrizione, mForCitect)

        'griglia occupa tutto il tabcontrol
        TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        ' Both grids fill their tab pages, so the tab control and its grids resize together with
        ' the window.
        grdVariabili.Dock = DockStyle.Fill
        grdConnessioni.Dock = DockStyle.Fill

        'Maggiorazione altezza riga griglie
        Dim altezzaIntestazione As Integer = CInt(grdVariabili.Rows(0).HeightDisplay * 1.2)
        ' Row 0 is the grids' caption row, and both grids get the same height taken from the
        ' variables grid; for example a height of 20 becomes CInt(24.0) = 24.
        grdVariabili.Rows(0).HeightDisplay = altezzaIntestazione
        grdConnessioni.Rows(0).HeightDisplay = altezzaIntestazione
        ' Each driver state maps to the image whose image-list key is the state's enum name, so
        ' the keys in MyImageList1 must match those names exactly or Images() gives no image for
        ' that state.
        mImgVariableMap.Add(Driver.StatoEnum.Disconnesso, MyImageList1.ImageList.Images(Driver.StatoEnum.Disconnesso.ToString))
        mImgVariableMap.Add(Driver.StatoEnum.Connesso, MyImageList1.ImageList.Images(Driver.StatoEnum.Connesso.ToString))
        mImgVariableMap.Add(Driver.StatoEnum.Errore, MyImageList1.ImageList.Images(Driver.StatoEnum.Errore.ToString))
        mImgVariableMap.Add(Driver.StatoEnum.Indefinito, MyImageList1.ImageList.Images(Driver.StatoEnum.Indefinito.ToString))
        mImgVariableMap.Add(Driver.StatoEnum.LastKnowValue, MyImageList1.ImageList.Images(Driver.StatoEnum.LastKnowValue.ToString))
        ' Column 0 holds the status value; with this map and ImageAndText off, the cell shows only
        ' the centred state image instead of the value's text.
        With grdVariabili.Cols(0)
            .ImageMap = mImgVariableMap
            .ImageAndText = False
            .ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
        End With


        ' The connections grid shares the same state-to-image map, so connection and variable
        ' states use the same icons.
        With grdConnessioni.Cols(0)
            .ImageMap = mImgVariableMap
            .ImageAndText = False
            .ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
        End With

        'Menu OPC
        msStrumentiOpzioniOPC.Visible = False

        'Colonna con OPC sottoscritto nascosta
        grdVariabili.Cols(grdVariabiliCols.Sottoscritta).Visible = False

        'voce uscita senza client attivi
        msStrumentiExitWithNoClient.Visible = False

        ' The status tab page is taken off the tab control at startup, so it is not shown unless
        ' code puts it back.
        TabControl.TabPages.Remove(tpStato)

        'lingua default
        setLanguage(mLandadorApplication.Setting.Language)
    End Sub

    ''' <summary>
    ''' Copies the project's date-time format into the logger, which uses the form with
    ''' milliseconds, and into the saved settings by index. It is called through the main-form
    ''' interface, so it must be rerun whenever the project options change.
    ''' </summary>
    Private Sub UpdateDateTimeFormat() Implements ILandadorFormMain.UpdateDateTimeFormat
        With mLandadorApplication
            .Logger.DateTimeFormat = .Progetto.OpzioniProgetto.DateTimeFormat.DateTimeMs
            .Setting.DateTimeFormat.Index = .Progetto.OpzioniProgetto.DateTimeFormat.Index
        End With
    End Sub
#End Region

#Region " Eventi Form "
    ''' <summary>
    ''' Order matters: unsaved changes are dealt with first, then the settings are written, then the
    ''' window either exits or stops the driver. Cancel on the save prompt returns before any
    ''' settings are saved.
    ''' </summary>
    Private Sub frm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Mono's Application.Exit raises Closing on this form again: that second call does nothing.
        Static uscita As Boolean
        If uscita Then Exit Sub
        ' Yes saves through the Save menu's own click handler, No goes on without saving, and
        ' Cancel keeps the window open.
        If mLandadorApplication.Modificato Then
            Select Case MsgBox(TestiCommon.strModifiche, MsgBoxStyle.Information Or MsgBoxStyle.YesNoCancel, TestiCommon.strModifiche2)
                Case MsgBoxResult.Yes : msFileSalva.PerformClick()
                Case MsgBoxResult.Cancel : e.Cancel = True : Exit Sub
            End Select
        End If

        ' Every value here is read from the live menus and components, so the saved settings match
        ' what the user sees at the moment of closing.
        With mLandadorApplication.Setting
            'settings log
            .SettingsLog = mLandadorApplication.Logger.Impostazioni
            'settings form
            If mSettingsReaded Then
                ' Window settings are written back only if they were read earlier, so a failed or
                ' skipped read does not overwrite the stored window layout.
                .SettingsFinestra = Impostazioni
            End If
            'progetti recenti
            .FileRecenti = FileRecenti

            'settings applicazione
            .Avviato = msStrumentiAvvio.Checked
            .CaricaUltimaConf = msStrumentiUltimoProgetto.Checked
            .AvviaRidotto = msStrumentiRidotto.Checked
            .Simulation = msStrumentiSimulation.Checked
            .TopMost = msStrumentiTopMost.Checked
            'salvataggio impostazioni su file (chiusura form principale)
            .Save(mLandadorApplication.FileImpostazioni)
        End With

        ' The counter starts at zero, so the exit branch depends only on whether the driver is
        ' running.
        Dim connclvars As Integer = 0
        With mLandadorApplication
            ' With the driver stopped, the static flag is set before Application.Exit so the
            ' repeated Closing call returns at once.
            If connclvars = 0 AndAlso (Not mLandadorApplication.DriverAvviato) Then
                uscita = True
                Application.Exit()
            Else
                ' With the driver running it is stopped through the Stop menu handler, passing
                ' Nothing for sender and event args.
                If mLandadorApplication.DriverAvviato Then
                    msStop_Click(Nothing, Nothing)
                End If
                If connclvars > 0 Then
                    ' This branch cancels the current close and hands it to the closing timer,
                    ' with the Chiusura flag marking that a close is pending.
                    mTimerChiusura = New Timer With {
                        .Interval = IntervalTimerChiusura
                    }
                    .Chiusura = True
                    e.Cancel = True
                    mTimerChiusura.Start()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Stopped first so it fires only once per attempted close. If a close is still pending and the
    ''' project does not allow closing with clients connected, the user confirms; No clears the
    ''' pending flag and the window stays open. In every other case the application exits.
    ''' </summary>
    Private Sub TimerChiusura_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mTimerChiusura.Tick
        mTimerChiusura.Stop()
        With mLandadorApplication
            If .Chiusura AndAlso Not .Progetto.OpzioniProgetto.CloseWithClientConnected Then
                If MessageBox.Show(Me, TestiCommon.strOPC1, TestiCommon.strOPCServer3, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                    Application.Exit()
                End If
                .Chiusura = False
            Else
                Application.Exit()
            End If
        End With
    End Sub

    ''' <summary>
    ''' aggiorna l'enable/visibile dei menu principali
    ''' </summary>
    Private Sub aggiornaMenu()
        ' Every item here depends only on DriverAvviato: while the driver runs, start is hidden
        ' and stop shown, and commands that create, open or change the structure of the project
        ' are disabled.
        With mLandadorApplication
            'menu start/stop driver
            msStart.Visible = Not .DriverAvviato
            msStop.Visible = .DriverAvviato
            tsStart.Enabled = Not .DriverAvviato
            tsStop.Enabled = .DriverAvviato
            'menu file
            msFileNuovo.Enabled = Not .DriverAvviato
            msFileApri.Enabled = Not .DriverAvviato
            msFileProgettiRecenti.Enabled = Not .DriverAvviato
            'menu strumenti
            msStrumentiSimulation.Enabled = Not .DriverAvviato
            'toolstrip
            tsNuovo.Enabled = Not .DriverAvviato
            tsApri.Enabled = Not .DriverAvviato
            tsConnessione.Enabled = Not .DriverAvviato
            cmConnessione.Enabled = Not .DriverAvviato
            tsVariabile.Enabled = Not .DriverAvviato
            cmVariabile.Enabled = Not .DriverAvviato
            msAddConnessione.Enabled = Not .DriverAvviato
            msAddVariabile.Enabled = Not .DriverAvviato
        End With
        ' Selection-dependent items are recalculated last, so they can override nothing above but
        ' always reflect the same driver state.
        aggiornaMenuEdit()
    End Sub

    Private Sub aggiornaMenuEdit()
        ' The result is True when the control that has focus has a usable selection: a tree node
        ' in TV, or a valid range in one of the two grids.
        Dim abilElemSelez As Boolean
        Try
            'se c'è almeno un elemento selezionato nel controllo attivo
            Select Case getSelectedControl()
                Case SelectedControl.PLC, SelectedControl.Area
                    ' For PLC and Area only TV and the connections grid count; if focus is
                    ' elsewhere, such as the variables grid, the selection is treated as empty.
                    abilElemSelez = If(Me.ActiveControl Is TV, TV.SelectedNode IsNot Nothing,
                                       If(Me.ActiveControl Is grdConnessioni, grdConnessioni.Selection.IsValid, False))
                Case SelectedControl.Variables
                    abilElemSelez = grdVariabili.Selection.IsValid
                Case SelectedControl.None
                    abilElemSelez = False
            End Select

            ' While the driver runs, every file, edit and mapping command is disabled whatever is
            ' selected.
            If mLandadorApplication.DriverAvviato Then
                'menu file
                msFileImporta.Enabled = False
                msFileImportaS7.Enabled = False
                msFileImportaTIA.Enabled = False
                msFileEsporta.Enabled = False

                'menu edit
                msEditTaglia.Enabled = False
                msEditCopia.Enabled = False
                msEditIncolla.Enabled = False
                msEditElimina.Enabled = False

                'toolstrip
                tsTaglia.Enabled = False
                tsCopia.Enabled = False
                tsIncolla.Enabled = False
                tsElimina.Enabled = False

                'menu contestuale
                cmTaglia.Enabled = False
                cmCopia.Enabled = False
                cmIncolla.Enabled = False
                cmElimina.Enabled = False

                'menu mappings
                msAddMapping.Enabled = False
                tsMapping.Enabled = False
                msAddMappingDatabase.Enabled = False
                tsMappingDatabase.Enabled = False
            Else
                'menu file
                msFileImporta.Enabled = IsNodoConnessione(TV.SelectedNode)
                msFileImportaS7.Enabled = msFileImporta.Enabled
                msFileImportaTIA.Enabled = msFileImporta.Enabled
                msFileEsporta.Enabled = msFileImporta.Enabled

                'menu edit
                msEditTaglia.Enabled = abilElemSelez
                'toolstrip
                tsTaglia.Enabled = abilElemSelez
                'menu contestuale
                cmTaglia.Enabled = abilElemSelez

                msEditCopia.Enabled = abilElemSelez
                tsCopia.Enabled = abilElemSelez
                cmCopia.Enabled = abilElemSelez
                'dipende dal path in memoria
                Dim abil As Boolean = False
                ' Paste depends on the type of the first clipboard item: variables can be pasted
                ' only into a selected connection node, connections can always be pasted, and an
                ' empty clipboard or any other type leaves paste disabled.
                If mAppunti.Count > 0 Then
                    Select Case mAppunti(0).GetType()
                        Case GetType(Driver.Variabile)
                            abil = IsNodoConnessione(TV.SelectedNode)
                        Case GetType(Driver.Connessione)
                            abil = True
                    End Select
                End If
                'menu edit
                msEditIncolla.Enabled = abil
                'toolstrip
                tsIncolla.Enabled = abil
                'menu contestuale
                cmIncolla.Enabled = abil

                'menu edit
                msEditElimina.Enabled = abilElemSelez
                'toolstrip
                tsElimina.Enabled = abilElemSelez
                'menu contestuale
                cmElimina.Enabled = abilElemSelez

                'menu mapping modbus TCP/RTU
                msAddMapping.Enabled = True
                tsMapping.Enabled = True
                'menu mapping database
                msAddMappingDatabase.Enabled = True
                tsMappingDatabase.Enabled = True
            End If

            ' Properties follow the selection in both driver states.
            msEditProprietà.Enabled = abilElemSelez
            'toolstrip
            tsProperty.Enabled = abilElemSelez
            'menu contestuale
            cmProprietà.Enabled = abilElemSelez

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on focus changes and just before the Edit menu and the tree context menu open, so their
    ''' items are correct when shown.
    ''' </summary>
    Private Sub eventiRicalcolaMenuEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.Enter, TV.Leave,
                                                                                                     grdVariabili.Enter,
                                                                                                     grdConnessioni.Enter,
                                                                                                     tpVariabili.Enter,
                                                                                                     tpConnessioni.Enter,
                                                                                                     msEdit.DropDownOpening,
                                                                                                     cmsTV.Opening
        aggiornaMenuEdit()
    End Sub

    ''' <summary>
    ''' Looks up the node by the connection name used as the key among TV's top-level nodes only. It
    ''' returns Nothing when no node has that key, and the cast fails if the node found is not a
    ''' NodoConnessione.
    ''' </summary>
    Public Function GetNodoConnessione(ByVal conn As Driver.Connessione) As NodoConnessione
        Dim nodo As System.Windows.Forms.TreeNode = TV.Nodes(conn.Name)
        If nodo Is Nothing Then
            Return Nothing
        End If
        Return CType(nodo, NodoConnessione)
    End Function

    ''' <summary>
    ''' The culture and help changes run only when the language actually changes, but everything
    ''' after the If always runs, so calling it with the current language (as init does) just
    ''' refreshes texts, icons, grids and menus.
    ''' </summary>
    Private Sub setLanguage(ByVal lang As Languages)
        With mLandadorApplication.Setting
            If .Language <> lang Then
                .Language = lang

                mLandadorApplication.HTMLHelp.Chiudi()
                ' English uses the neutral English UI culture with invariant formatting for
                ' numbers and dates, while Italian uses it-IT for both the UI texts and the
                ' formatting.
                If .Language = Languages.EN Then
                    CultureManager.ApplicationUICulture = New System.Globalization.CultureInfo("en")
                    System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
                Else
                    CultureManager.ApplicationUICulture = New System.Globalization.CultureInfo("it-IT")
                    System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")
                End If
                mLandadorApplication.SetHelpFile(.Language)

                'aggiornamento icone menu con translate
                For Each t As ToolStripItem In mnuStrip.Items
                    For Each tsi As ToolStripItem In (CType(t, ToolStripMenuItem)).DropDownItems
                        ' Each item's current image key is read and set again through
                        ' MyImageList1, so the icon is applied again after the texts change.
                        MyImageList1.SetImageKeyTSI(tsi, MyImageList1.GetImageKeyTSI(tsi))
                    Next
                Next
                For Each t As ToolStripItem In ts.Items
                    MyImageList1.SetImageKeyTSI(t, MyImageList1.GetImageKeyTSI(t))
                Next
                For Each t As ToolStripItem In cmNI.Items
                    MyImageList1.SetImageKeyTSI(t, MyImageList1.GetImageKeyTSI(t))
                Next
            End If
        End With
        msAiutoAbout.Text &= String.Concat(App.Descrizione, " ...")
        MyImageList1.SetImageKeyTSI(msAiutoAbout, "AppIcon")
        NI.Text = String.Concat(App.Descrizione, mForCitect)

        SetText()

        msStrumentiInglese.Checked = (mLandadorApplication.Setting.Language = Languages.EN)
        msStrumentiItaliano.Checked = (mLandadorApplication.Setting.Language = Languages.IT)

        ' Captions, icons, menu state and grid contents are rebuilt in the new language;
        ' aggiornaMenu also reruns the edit-menu rules.
        setGridCaptionName()
        loadMenuIcons(True)
        aggiornaMenu()
        AggiornaGrids()

        TV.ExpandAll()
        msStrumentiConfigServer.Visible = False
        rendering()
    End Sub

    ''' <summary>
    ''' A static flag keeps the caption setting to the first call, and since it is a Static local in
    ''' an instance method it lasts for the life of this form.
    ''' </summary>
    Private Sub grdCommand_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Static primavolta As Boolean = True
        If primavolta Then
            setGridCaptionName()
            primavolta = False
        End If
    End Sub
    ''' <summary>
    ''' On the first paint of the connections grid the captions are set again once; later paints
    ''' skip this.
    ''' </summary>
    Private Sub grdConnessioni_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grdConnessioni.Paint
        Static primavolta As Boolean = True
        If primavolta Then
            setGridCaptionName()
            primavolta = False
        End If

    End Sub

    ''' <summary>
    ''' The connections grid is addressed by column name and the variables grid by column index.
    ''' Reordering the variables columns moves these captions. CurrentRefreshTime gets no
    ''' caption here.
    ''' </summary>
    Private Sub setGridCaptionName()

        With grdConnessioni
            .Cols("Status").Caption = TestiCommon.Status
            .Cols("Name").Caption = TestiComuni.Nome
            .Cols("HostRemoto").Caption = TestiS7.IndirizzoIP
            .Cols("PortaRemota").Caption = TestiS7.PortaIP
            .Cols("Description").Caption = TestiComuni.Descrizione
            .Cols("EnableRefreshTime").Caption = TestiS7.EnableRefreshTime
            .Cols("Enabled").Caption = TestiComuni.Active
        End With

        With grdVariabili
            .Cols(grdVariabiliCols.Status).Caption = TestiCommon.Status
            .Cols(grdVariabiliCols.Name).Caption = TestiComuni.Nome
            .Cols(grdVariabiliCols.Valore).Caption = TestiComuni.Valore
            .Cols(grdVariabiliCols.NuovoValore).Caption = TestiCommon.NuovoValore

            .Cols(grdVariabiliCols.LastReadTime).Caption = TestiCommon.LastReadTime
            .Cols(grdVariabiliCols.Indirizzo).Caption = TestiComuni.Indirizzo
            .Cols(grdVariabiliCols.TipoDati).Caption = TestiComuni.TipoDato
            .Cols(grdVariabiliCols.Lunghezza).Caption = TestiCommon.Lunghezza
            .Cols(grdVariabiliCols.Scalata).Caption = TestiCommon.Scaled
            .Cols(grdVariabiliCols.Attivo).Caption = TestiComuni.Active
            .Cols(grdVariabiliCols.Sottoscritta).Caption = TestiCommon.Sottoscritto
            .Cols(grdVariabiliCols.Description).Caption = TestiComuni.Descrizione
        End With
    End Sub

    ''' <summary>
    ''' The S7 project form returns a variable table, or Nothing when no table results, and in that
    ''' case nothing is imported.
    ''' </summary>
    Private Sub msFileImportaS7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileImportaS7.Click
        Dim ofdlg As New OpenFileDialog With {
            .Title = TestiS7.ApriProgettoS7,
            .Filter = "Step7 Project|*.s7p",
            .CheckFileExists = True
        }

        If ofdlg.ShowDialog() <> DialogResult.OK Then Exit Sub

        mVarTable = Projects.ShowS7ProjectForm(Me, ofdlg.FileName, False)

        If mVarTable Is Nothing Then Exit Sub
        ' The target is the selected connection; this menu is enabled only when the tree's
        ' selected node is a connection node, so getSelectedNodeConnessione should find one here.
        Dim f As New frmImportS7(mLandadorApplication, mVarTable, getSelectedNodeConnessione().Connessione)
        f.ShowDialog(Me)
        ' The tree is refreshed after the import dialog whatever its result.
        updateTV()
    End Sub

    Private Sub msFileImportaTIA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileImportaTIA.Click

        Dim ofdlg As New OpenFileDialog With {
            .Title = TestiS7.ApriFileTIA,
            .Filter = "Source file|*.db",
            .CheckFileExists = True
        }

        If ofdlg.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' A source file that cannot be read is logged and the logger window is shown, and the
        ' import stops before the import dialog opens.
        Try
            mVarTable = Sources.GetVariablesFromSource(ofdlg.FileName)
        Catch ex As Exception
            mLandadorApplication.Logger.WriteError(ex.Message, True)
            Me.ShowLogger()
            Exit Sub
        End Try

        If mVarTable Is Nothing Then Exit Sub
        Dim f As New frmImportS7(mLandadorApplication, mVarTable, getSelectedNodeConnessione().Connessione)
        f.ShowDialog(Me)
        updateTV()
    End Sub

    ''' <summary>
    ''' The slave window's layout is restored from the settings and stored again after it closes,
    ''' whatever the result. On OK the mapping window opens, and its own OK opens this window again,
    ''' so the two alternate until one is closed without OK.
    ''' </summary>
    Private Sub msAddModbusSlave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsModbusSlave.Click, msAddModbusSlave.Click
        Dim mbsa As New ModbusSlaveApplication(Me.mLandadorApplication)
        Dim f As New frmMBSlave(mbsa)
        If (mLandadorApplication.Setting.SettingsFinestraMBSlave IsNot Nothing) Then
            f.Impostazioni = mLandadorApplication.Setting.SettingsFinestraMBSlave
        End If
        Dim esito As Boolean = (f.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK)
        mLandadorApplication.Setting.SettingsFinestraMBSlave = f.Impostazioni

        f.Dispose()

        If esito Then
            msAddMapping.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The mapping settings are loaded into the dialog and written back after it closes whatever
    ''' the result; OK leads back to the Modbus slave window through its menu click.
    ''' </summary>
    Private Sub msAddMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMapping.Click, msAddMapping.Click
        With mLandadorApplication
            Dim risultato As DialogResult
            Dim f As New frmModbusMapping(mLandadorApplication)

            If (.Setting.MBSlaveMappingSetting IsNot Nothing) Then
                f.Setting = .Setting.MBSlaveMappingSetting
            End If

            risultato = f.ShowDialog(Me)

            .Setting.MBSlaveMappingSetting = f.Setting
            f.Dispose()

            If (risultato = System.Windows.Forms.DialogResult.OK) Then
                msAddModbusSlave.PerformClick()
            End If
        End With
    End Sub

    ''' <summary>
    ''' The same alternation as the Modbus pair: OK here opens the database mapping window, and OK
    ''' there reopens this one.
    ''' </summary>
    Private Sub msAddDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsDatabase.Click, msAddDatabase.Click
        Dim f As New frmDatabaseMain()
        If (mLandadorApplication.Setting.SettingsFinestraDatabase IsNot Nothing) Then
            f.Impostazioni = mLandadorApplication.Setting.SettingsFinestraDatabase
        End If
        Dim esito As Boolean = (f.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK)
        mLandadorApplication.Setting.SettingsFinestraDatabase = f.Impostazioni

        f.Dispose()

        If (esito) Then
            msAddMappingDatabase.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The mapping settings are saved after the dialog closes whatever the result; only OK returns
    ''' to the database window.
    ''' </summary>
    Private Sub msAddMappingDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMappingDatabase.Click, msAddMappingDatabase.Click
        With mLandadorApplication
            Dim risultato As DialogResult
            Dim f As New frmDatabaseMapping(mLandadorApplication)

            If (.Setting.DatabaseMappingSetting IsNot Nothing) Then
                f.Setting = .Setting.DatabaseMappingSetting
            End If

            risultato = f.ShowDialog(Me)

            .Setting.DatabaseMappingSetting = f.Setting
            f.Dispose()

            If (risultato = System.Windows.Forms.DialogResult.OK) Then
                msAddDatabase.PerformClick()
            End If
        End With
    End Sub

#End Region

#Region " Salva/Carica valori "

    ''' <summary>
    ''' Each variables-grid row is bound to a Driver.Variabile through its DataSource, so the row
    ''' must be a data row and not the caption row.
    ''' </summary>
    Private Function getVariableFromRow(ByVal row As Integer) As Driver.Variabile
        Return CType(grdVariabili.Rows(row).DataSource, Driver.Variabile)
    End Function

    ''' <summary>
    ''' The extension appears in the filter's description and in its pattern, giving a single filter
    ''' entry for the S7val file type used by both the save and the load dialogs.
    ''' </summary>
    Private Function getS7ValExtensionFilter() As String
        Dim ext As String = "S7val"
        Return "File {0} (*.{0})|*.{0}".FormatWith(ext)
    End Function

    ''' <summary>
    ''' The dialog starts in the project's folder and proposes the connection's name only when the
    ''' project has been saved under a name; otherwise the dialog uses its own defaults.
    ''' </summary>
    Private Sub btnSalvaValoriConNome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalvaValoriConNome.Click
        Dim nodoConnessione As NodoConnessione = getSelectedNodeConnessione()
        If nodoConnessione IsNot Nothing Then
            Dim dialog As New SaveFileDialog With {
                .Filter = getS7ValExtensionFilter(),
                .FilterIndex = 1,
                .RestoreDirectory = True
            }
            If mNomeFile <> NO_NAME Then
                dialog.InitialDirectory = Path.GetDirectoryName(mNomeFile)
                dialog.FileName = nodoConnessione.Name
            End If

            If dialog.ShowDialog() = DialogResult.OK Then
                'salva i valori delle variabili sul file S7val
                salvaValori(dialog.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the byte image and the addressing data of every variable of the selected connection
    ''' to the given file, with no backup copy of that file. Without a valid licence the running
    ''' byte total is checked against a fixed limit; when it is passed a message is shown and the
    ''' loop stops, and the variables collected up to then are still saved.
    ''' </summary>
    Private Sub salvaValori(ByVal fileName As String)
        Dim nodoConnessione As NodoConnessione = getSelectedNodeConnessione()
        If nodoConnessione IsNot Nothing Then
            Try
                'salva i valori delle variabili sul file S7val
                Dim val As New InstantaneousValues(fileName) With {
                    .BackupFile = False
                }

                Dim sizeTotale As Integer = 0
                Dim b As Byte() = New Byte() {}
                Dim isLicenzaOK As Boolean = mLandadorApplication.License.LicenzaOK()

                For Each v As Driver.Variabile In nodoConnessione.Connessione.Variabili
                    b = v.ValoreToByte
                    sizeTotale += b.Length

                    If (Not isLicenzaOK) Then
                        If (sizeTotale > MAX_FILE_RECENTI) Then
                            MessageBox.Show(TestiS7.Demo20Byte, "S7.Net to Modbus", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit For
                        End If
                    End If

                    If b IsNot Nothing Then
                        val.Values.Add(New InstantaneousValue With {
                                       .Name = v.Name,
                                       .DataBlock = v.DataBlock,
                                       .TipoDati = v.TipoDati,
                                       .Indirizzo = v.Indirizzo,
                                       .Bit = v.Bit,
                                       .Tipo = v.Tipo,
                                       .Length = v.Length,
                                       .ValueToString = v.ValoreToString,
                                       .ValueToByte = b
                                       })

                    End If
                Next
                val.Save()
                ' The path is part of the project, so saving under a new name records it on the
                ' connection and marks the project as modified, which makes the quick save and
                ' quick load commands use the new file.
                If nodoConnessione.Connessione.FileS7Val <> fileName Then
                    nodoConnessione.Connessione.FileS7Val = fileName
                    updateSalvataggioValori(False)
                    mLandadorApplication.Modificato = True
                End If
            Catch ex As Exception
                ' Any failure while building or writing the file is logged, and the connection's
                ' stored path is left as it was.
                mLandadorApplication.Logger.WriteException(ex.Message, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Quick save to the connection's stored file; it does nothing when no file has been recorded
    ''' yet, and does not check that the file exists because saving creates it.
    ''' </summary>
    Private Sub btnSalvaValori_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalvaValori.Click
        Dim nodoConnessione As NodoConnessione = getSelectedNodeConnessione()
        If nodoConnessione IsNot Nothing Then
            Dim s As String = nodoConnessione.Connessione.FileS7Val

            If s.IsNotEmptyOrWhiteSpace() Then
                salvaValori(s)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the save dialog, this one needs an existing file, and it starts in the project's
    ''' folder only when the project has a name.
    ''' </summary>
    Private Sub btnCaricaValori_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCaricaValori.Click
        Dim dialog As New OpenFileDialog With {
            .Filter = getS7ValExtensionFilter(),
            .Multiselect = False,
            .CheckFileExists = True,
            .FilterIndex = 1,
            .RestoreDirectory = True
        }
        If mNomeFile <> NO_NAME Then dialog.InitialDirectory = IO.Path.GetDirectoryName(mNomeFile)

        If dialog.ShowDialog() = DialogResult.OK Then
            caricaValori(dialog.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Quick load from the connection's stored file; it does nothing unless a path is recorded and
    ''' that file still exists on disk.
    ''' </summary>
    Private Sub btnCaricaValoriCorrente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCaricaValoriCorrente.Click
        Dim nodoConnessione As NodoConnessione = getSelectedNodeConnessione()
        If nodoConnessione IsNot Nothing Then
            Dim s As String = nodoConnessione.Connessione.FileS7Val

            If (s.IsNotEmptyOrWhiteSpace() AndAlso IO.File.Exists(s)) Then
                caricaValori(s)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
