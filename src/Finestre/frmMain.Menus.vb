' Runs the main window's menus, the recent-projects list, the tray icon and the saving of the
' window's position, and also exposes the log control through ILandadorFormMain. Recent files live
' only as menu item texts of the form "NN - path", so FileRecenti, aggiornaFileRecenti and
' msFileRecentiClick all strip a fixed 5-character prefix to get the path back. Minimizing hides
' the form. The tray icon brings it back, and saved window settings are applied only on the first
' show. The File menu handlers call fileNuovo, fileSalva and fileSalvaConNome, and the Tools
' handlers mostly toggle check marks that other code reads later.
Imports Landador.McLog
Imports Landador.Controlli
Imports Landador.Utility
Imports Landador.Utility.FileUtils

Namespace Finestre
Partial Friend Class frmMain : Inherits System.Windows.Forms.Form : Implements ILandadorFormMain

#Region " Windows Form Designer generated code "

	''' <summary>
	''' The application object is stored only after InitializeComponent, so designer-created
	''' controls cannot use mLandadorApplication during their own setup.
	''' </summary>
	Public Sub New(ByVal ma As LandadorApplication)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mLandadorApplication = ma
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing = True Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region
#Region " Log "

    ''' <summary>
    ''' Returns the designer's ctlLogger control, so callers that hold only the ILandadorFormMain
    ''' interface can write to the log tab.
    ''' </summary>
    Public ReadOnly Property LogControl() As McLog.ILogControl Implements ILandadorFormMain.LogControl
        Get
            Return ctlLogger
        End Get
    End Property

#End Region
#Region " File recenti "

    'Ottiene dall'indice e nome file il testo da visualizzare in MRU
    Private Function getFileRecenteText(ByVal i As Integer, ByVal nomefile As String) As String
        ' The index is padded to two digits, so the prefix is always 5 characters while the index
        ' is below 100; for example 3 and "C:\a.prj" give "03 - C:\a.prj".
        Return i.ToString("00") & " - " & nomefile
    End Function

    Public Property FileRecenti() As Generic.List(Of String)
        Get
            Dim files As New Generic.List(Of String)
            For i As Integer = 0 To msFileProgettiRecenti.DropDownItems.Count - 1
                ' Every drop-down item is assumed to carry the "NN - " prefix; Substring(5) turns
                ' "03 - C:\a.prj" back into "C:\a.prj", and it would throw on a shorter text.
                files.Add(msFileProgettiRecenti.DropDownItems.Item(i).Text.Substring(5))
            Next
            Return files
        End Get
        Set(ByVal value As Generic.List(Of String))
            If value Is Nothing Then Exit Property

            ' i counts only files that still exist on disk, so numbering stays continuous. For
            ' example, with ["a", "", "b"] where both a and b exist, the entries become "01 - a"
            ' and "02 - b" at positions 0 and 1, ahead of any items already present.
            Dim i As Integer = 0
            For j As Integer = 0 To value.Count - 1
                Dim file As String = value.Item(j).ToString
                If file.Length > 0 AndAlso IO.File.Exists(file) Then
                    Dim mnu As New ToolStripMenuItem
                    mnu.Text = getFileRecenteText(i + 1, file)
                    ' The shared delegate instance is attached so that RemoveHandler with the same
                    ' instance can detach it later.
                    AddHandler mnu.Click, mEventHandlerFileRecenti
                    msFileProgettiRecenti.DropDownItems.Insert(i, mnu)
                    i += 1
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Puts nomeFile at the top as entry 01, removes any older entry for the same file, renumbers
    ''' the list and limits its length.
    ''' </summary>
    Private Sub aggiornaFileRecenti(ByVal nomeFile As String)

        'usa menu da msFileProgettiRecenti.DropDownItems perchè se non aperto è array vuoto e non elementi inseriti nel menu
        'inserisce file in testa

        Dim itms As ToolStripItemCollection = msFileProgettiRecenti.DropDownItems
        Dim mnu As New ToolStripMenuItem
        mnu.Text = getFileRecenteText(1, nomeFile)
        AddHandler mnu.Click, mEventHandlerFileRecenti
        itms.Insert(0, mnu)

        'ciclo da fondo per eliminare duplicati di file in menu 
        For i As Integer = itms.Count - 1 To 1 Step -1
            ' After the insert, an old item at position i carries the number i (it was numbered i
            ' when it sat at i-1), so comparing with getFileRecenteText(i, nomeFile) finds an
            ' earlier copy of the same file. Looping backwards keeps the remaining indexes valid
            ' after RemoveAt.
            If itms.Item(i).Text = getFileRecenteText(i, nomeFile) Then
                RemoveHandler itms.Item(i).Click, mEventHandlerFileRecenti
                itms.RemoveAt(i)
            End If
        Next

        'aggiorna indici voci menu 
        For i As Integer = 1 To itms.Count - 1
            ' Items from position 1 onward are renumbered i+1 by keeping the path after the
            ' 5-character prefix; for example "01 - x" at position 1 becomes "02 - x".
            itms.Item(i).Text = getFileRecenteText(i + 1, itms.Item(i).Text.Substring(5))
        Next

        'Toglie l'ultimo se piu di 20
        'NB non pùò essere >21 perchè aggiunto un elemento
        If itms.Count = 21 Then
            ' The handler is detached before the item is removed so the discarded menu item no
            ' longer refers to the shared delegate.
            RemoveHandler itms.Item(MAX_FILE_RECENTI).Click, mEventHandlerFileRecenti
            itms.RemoveAt(MAX_FILE_RECENTI) 'rimuove ultimo
        End If
    End Sub

    'L'event handler dei file recenti chiama la routine di apertura
    Private mEventHandlerFileRecenti As New System.EventHandler(AddressOf msFileRecentiClick)
    ''' <summary>
    ''' The sender is the clicked recent-file item; its text without the "NN - " prefix is the path
    ''' passed to fileApri.
    ''' </summary>
    Private Sub msFileRecentiClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnu As ToolStripMenuItem = sender
        fileApri(mnu.Text.Substring(5))
    End Sub

#End Region
#Region " Gestione settings "
    'flag che indica che poissibile leggere i settings, solo dopo che settings caricati
    Private mSettingsReaded As Boolean = False

    Private mStatoFinestra As FormWindowState = Windows.Forms.FormWindowState.Normal

    ''' <summary>
    ''' Runs on both Resize and Move. The normal bounds are recorded only while the state is Normal,
    ''' so a maximized or minimized window does not overwrite them.
    ''' </summary>
    Private Sub dimensioni_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize, MyBase.Move

        'Conserva il valore di left perchè se va in minimizzate lo mette a -32000,
        'e se lo salva nei settings lo perde
        If Me.WindowState = FormWindowState.Normal Then
            If Me.Left <> -32000 Then mNormalLeft = Me.Left
            If Me.Top <> -32000 Then mNormalTop = Me.Top
            mNormalWidth = Me.Width
            mNormalHeight = Me.Height
        End If
        If Me.WindowState = FormWindowState.Minimized Then
            ' Minimizing sends the form to the tray instead of the taskbar. mStatoFinestra keeps
            ' the last non-minimized state, so restoring from the tray brings back Normal or
            ' Maximized.
            Me.Hide()
        Else
            mStatoFinestra = Me.WindowState
        End If
    End Sub

#End Region
#Region " VIEW/Show/Hide ----- Tasto destro icona "

    Private Sub cmNiNascondi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmNiNascondi.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Only one of Hide and Show appears in the tray menu, matching whether the form is currently
    ''' visible.
    ''' </summary>
    Private Sub cmNI_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmNI.Opening
        'Aggiusta voci menu in base a visibilità finestra
        cmNiNascondi.Visible = Me.Visible
        cmNiVisualizza.Visible = Not Me.Visible
    End Sub

    Private Sub NI_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NI.DoubleClick, cmNiVisualizza.Click
        'La visualizza
        If mSettingsReaded = False Then
            ' The flag is set before the Try, so a failure while applying settings is not retried
            ' on later shows, and the exception is ignored.
            mSettingsReaded = True
            Try
                If mLandadorApplication.Setting.SettingsFinestra IsNot Nothing Then
                    Me.Impostazioni = mLandadorApplication.Setting.SettingsFinestra
                    mStatoFinestra = mLandadorApplication.Setting.SettingsFinestra.WindowState
                Else
                    'Default
                    Me.StartPosition = Windows.Forms.FormStartPosition.WindowsDefaultLocation
                    Me.WindowState = FormWindowState.Normal
                    mStatoFinestra = FormWindowState.Normal
                End If
            Catch ex As Exception
                'Nessuna operazione
            End Try
        End If
        MyBase.Show()
        ' The state is set after Show, so a window that was maximized before being hidden opens
        ' maximized again.
        Me.WindowState = mStatoFinestra
    End Sub

    Private Sub frm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' When the "start reduced" option is checked, the form hides as soon as it is first shown
        ' and stays reachable only from the tray icon.
        If msStrumentiRidotto.Checked Then
            Me.Hide()
        End If
    End Sub


#End Region
#Region " menu Ini "

    Private Sub msAiutoGuida_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoGuida.Click
        With mLandadorApplication
            .HTMLHelp.VisualizzaTopic(.HelpPrefix & "Default.htm", Nothing)
        End With
    End Sub

    Public Sub ShowAbout(Optional ByVal width As Int32 = 0)
        Dim frmAbout As New frmAbout
        ' A positive width widens the about box by that many pixels; zero or a negative value
        ' keeps the designer width.
        If width > 0 Then
            With frmAbout
                .Width = .Width + width
            End With

        End If
        'proprieta
        frmAbout.LogoImage = Landador.AssemblyVersion.LogoAbout
        frmAbout.Web = "http://www.vendorweb.example"
        frmAbout.Email = "info@vendorweb.example"
        frmAbout.ApplicationName = Landador.Configurazione.App.Descrizione
        'In fullversion contiene anche data di creazione di ent (da compilazione)
        frmAbout.Version = Landador.Configurazione.App.FullVersionFormatted
        frmAbout.Company = "Landador S.r.l."
        frmAbout.Copyright = "Copyright © 2002-2026 Landador S.r.l."
        frmAbout.ByLandador = False

        'Visualizza info da terms file licenza
        frmAbout.FileInfo = mLandadorApplication.GetLicenseTermsFile()

        'visualizza
        With frmAbout
            .ShowAbout(Me)
        End With
    End Sub

    Private Sub msAiutoRegistrazione_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoRegistrazione.Click
        mLandadorApplication.License.ShowLicenceForm(Me)
    End Sub

    Private Sub msAiutoUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoUpdate.Click
        Landador.Update.CheckUpdate.ShowUpdateForm(LTUGUID.S7Net2Modbus, Me)
    End Sub

    Public Sub ShowLogger()
        Me.TabControl.SelectedTab = tpLog
    End Sub

    Private Sub msStrumentiOpzioni_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiOpzioni.Click
        Dim opzioni As New frmOpzioni(mLandadorApplication)
        opzioni.ShowDialog(Me)
        opzioni.Dispose()
        ' The date-time format is refreshed after the options dialog closes, so a format change
        ' made there is applied to this form.
        updateDateTimeFormat()
    End Sub

    Private Sub msStrumentiOpzioniDebug_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiOpzioniDebug.Click
        ' All six flags are True, so the logger settings form shows every option. A fresh
        ' Setting.Save runs only when the user confirms with OK.
        Const showFileMax As Boolean = True, showFileNome As Boolean = True, showFileNumero As Boolean = True, showReset As Boolean = True, showConsole As Boolean = True, showLogServer As Boolean = True
        If mLandadorApplication.Logger.ShowSettingForm(Me, mLandadorApplication.HTMLHelp, showFileMax, showFileNome, showFileNumero, showReset, showConsole, showLogServer, mLandadorApplication.HelpPrefix) = DialogResult.OK Then
            'anche se loggerSetting salva da solo fa comunque save dei settings per la gestione secondaria utenze
            mLandadorApplication.Setting.Save()
        End If
    End Sub

    Private Sub msStrumentiAvvio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiAvvio.Click
        msStrumentiAvvio.Checked = Not msStrumentiAvvio.Checked
        ' Checking the startup option also checks the last-project option, and unchecking the
        ' last-project option (below) clears the startup option. Startup therefore never stays
        ' checked without last-project.
        If msStrumentiAvvio.Checked Then msStrumentiUltimoProgetto.Checked = True
    End Sub

    Private Sub msStrumentiUltimoProgetto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiUltimoProgetto.Click
        msStrumentiUltimoProgetto.Checked = Not msStrumentiUltimoProgetto.Checked
        If Not msStrumentiUltimoProgetto.Checked Then msStrumentiAvvio.Checked = False
    End Sub

    Private Sub msStrumentiRidotto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiRidotto.Click
        msStrumentiRidotto.Checked = Not msStrumentiRidotto.Checked
    End Sub
    Private Sub msStrumentiSimulation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiSimulation.Click
        'flip simulazione
        msStrumentiSimulation.Checked = Not msStrumentiSimulation.Checked
    End Sub

    Private Sub msStrumentiTopMost_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiTopMost.Click
        'Mette in primo piano
        msStrumentiTopMost.Checked = Not msStrumentiTopMost.Checked
        ' TopMost follows the new check state straight away.
        Me.TopMost = msStrumentiTopMost.Checked
    End Sub
    Private Sub msStrumentiLingua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiInglese.Click, msStrumentiItaliano.Click
        ' The window settings are captured before the language switch and reapplied afterwards, so
        ' the size, position and state in effect before the switch are restored.
        Dim impF As Landador.ImpostazioniFinestra = Impostazioni
        If sender Is msStrumentiItaliano Then
            setLanguage(Landador.Languages.Italiano)
        Else
            setLanguage(Landador.Languages.English)
        End If

        'Aggiorna anche finestra e terminale
        Impostazioni = impF
    End Sub


#End Region
#Region " Esci "

    Private Sub msFileEsci_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileEsci.Click, cmNiEsci.Click
        Close()
    End Sub


#End Region
#Region " menu FILE "


    Private Sub msFileSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileSalva.Click
        fileSalva()
    End Sub

    Private Sub msFileSalvaConNome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileSalvaConNome.Click
        fileSalvaConNome()
    End Sub

    Private Sub msFileNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileNuovo.Click
        fileNuovo()
    End Sub


#End Region

#Region " propietà Variabili processo "
    Private mImgVariableMap As Hashtable = New Hashtable
#End Region

#Region " menu EDIT "
    Private mForCitect As String = String.Empty
#End Region

    ''' <summary>
    ''' Starts as an empty list of Driver.Variabile created together with the form.
    ''' </summary>
    Private mVariabili As New List(Of Driver.Variabile)

End Class
End Namespace
