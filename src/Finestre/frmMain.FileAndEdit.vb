' Handles the main window's project file commands (new, open, save, save as), CSV import and
' export of one connection's variables, and the Edit menu (properties, delete, copy, cut, paste)
' over the tree and the two grids. Opening runs fileApri, which calls checkModificato, then
' fileNuovo, then leggiFileConfigurazione and Project.Restore. Importing reads the file and hands
' its text to doImport, which parses each row through tryGetVarFromRow and asks frmMsgCopia how to
' handle duplicate names. The methods share mNomeFile, mLandadorApplication.Modificato and the
' mAppunti clipboard list. Unsaved changes must be resolved through checkModificato before the
' current project is thrown away.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Landador.Configurazione
Imports Landador.Driver
Imports Landador.MathUtils
Imports Landador.Risorse
Imports Landador.Extensions
Imports C1.Win.C1FlexGrid
Imports Landador.Controlli

Namespace Finestre
    Partial Friend Class frmMain
        Inherits System.Windows.Forms.Form

        'Dichiarazione delle costanti per l'import e l'export delle variabili.
        Private Const FilterCSV As String = "File CSV (*.csv)|*.csv"
        ''' <summary>
        ''' Export writes this header first, and import needs the first line, once trimmed, to match
        ''' it exactly. Its ten column names give the positions tryGetVarFromRow reads: 0 is Name, 1
        ''' is Type, 2 is DataBlock, and so on up to 9 for Description.
        ''' </summary>
        Private Const IMP_EXP_INTESTAZIONE As String = _
                "Name;Type;DataBlock;Address;BitAddress;DataType;Length;RefreshTime;Active;Description"

#Region " Menu File "

        ''' <summary>
        ''' FilterIndex is 1-based, so 2 preselects the second entry of the filter string from
        ''' getExtensionFilter. When a project name is known, the dialog starts in that project's
        ''' folder.
        ''' </summary>
        Private Sub msFileApri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileApri.Click
            Dim openFile As OpenFileDialog = New OpenFileDialog
            openFile.Filter = getExtensionFilter()
            openFile.Multiselect = False
            openFile.FilterIndex = 2
            openFile.RestoreDirectory = True

            If mNomeFile.IsNotEmptyOrWhiteSpace Then
                openFile.InitialDirectory = System.IO.Path.GetDirectoryName(mNomeFile)
            End If

            ' No unsaved-changes prompt is needed here, because fileApri asks before it loads
            ' anything.
            If openFile.ShowDialog() = DialogResult.OK Then
                fileApri(openFile.FileName)
            End If

            openFile = Nothing
        End Sub

        ''' <summary>
        ''' Only a connection node is accepted as the import target. An area node is refused here,
        ''' although paste does accept one.
        ''' </summary>
        Private Sub msFileImporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileImporta.Click
            If Not IsNodoConnessione(TV.SelectedNode) Then
                MsgBox(TestiCommon.SelezionaDispositivo, MsgBoxStyle.Exclamation)
                Return
            End If

            If IsNodoConnessione(TV.SelectedNode) Then
                Dim fileApri As OpenFileDialog = New OpenFileDialog()
                With fileApri
                    .Filter = FilterCSV
                    .FilterIndex = 1
                    .RestoreDirectory = True
                    .CheckFileExists = True
                    .Multiselect = False
                End With

                If fileApri.ShowDialog() = DialogResult.OK Then
                    Dim fileContents As String
                    ' Exceptions from reading the file or from doImport go only to the log.
                    ' Row-level problems are logged inside doImport and do not throw.
                    Try
                        mLandadorApplication.Logger.WriteInfo(String.Concat(TestiCommon.ImportVarsInizio, fileApri.FileName), True)
                        fileContents = Landador.Utils.FileUtils.ReadFromFile(fileApri.FileName)
                        ' The cast holds because IsNodoConnessione was checked just above.
                        doImport(DirectCast(TV.SelectedNode, NodoConnessione).Connessione, fileContents)
                        mLandadorApplication.Logger.WriteInfo(String.Concat(TestiCommon.ImportVarsFine, fileApri.FileName), True)
                    Catch ex As Exception
                        mLandadorApplication.Logger.WriteError(ex.ToString, True)
                    End Try

                    ' The log tab is shown after every import attempt, failed or not, so the user
                    ' sees the per-row messages.
                    TabControl.SelectTab(tpLog)
                End If

            End If
        End Sub

        ''' <summary>
        ''' With no connection node selected, nothing happens and no message is shown. On a write
        ''' error only ex.Message is logged, not the stack trace.
        ''' </summary>
        Private Sub msFileEsporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileEsporta.Click
            If IsNodoConnessione(TV.SelectedNode) Then
                Dim fileSalva As New SaveFileDialog
                With fileSalva
                    .Filter = FilterCSV
                    .FilterIndex = 1
                    .RestoreDirectory = True
                End With

                'Permette di definire il nome del file da salvare.
                If fileSalva.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    'Salvataggio.
                    Try
                        Landador.Utils.FileUtils.WriteToFile(getExportStr(DirectCast(TV.SelectedNode, NodoConnessione).Connessione), fileSalva.FileName, True)
                    Catch ex As Exception
                        mLandadorApplication.Logger.WriteError(ex.Message, True)
                    End Try
                End If
            End If
        End Sub

#End Region

#Region " Funzioni ausiliarie file "

        ''' <summary>
        ''' Builds one CSV line per variable, in the order of conn.Variabili, with the fields joined
        ''' by IMP_EXP_SEP in the same order as IMP_EXP_INTESTAZIONE. Import reads this text back
        ''' through tryGetVarFromRow.
        ''' </summary>
        Private Function getExportStr(ByVal conn As Connessione) As String
            'Versione che esporta esattamente tutti i dati
            Dim sBuilder As New StringBuilder
            sBuilder.AppendLine(IMP_EXP_INTESTAZIONE)

            For Each var As Variabile In conn.Variabili
                sBuilder.Append(var.Name)
                sBuilder.Append(IMP_EXP_SEP)
                ' Casting to the enum makes ToString write the member name rather than the number,
                ' and System.Enum.Parse in tryGetVarFromRow accepts that name on import.
                sBuilder.Append(CType(var.Tipo, ProtocolArea).ToString)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.Append(var.DataBlock)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.Append(var.Indirizzo)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.Append(var.Bit)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.Append(CType(var.TipoDati, ProtocolDataType).ToString)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.Append(var.LengthToString)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.Append(var.RefreshTime)
                sBuilder.Append(IMP_EXP_SEP)
                ' A Boolean appended this way is written as "True" or "False", which
                ' Boolean.TryParse accepts on import.
                sBuilder.Append(var.Attivo)
                sBuilder.Append(IMP_EXP_SEP)
                sBuilder.AppendLine(var.Description)
            Next var

            'Ritorna la stringa.
            Return sBuilder.ToString
        End Function

#End Region

#Region " Import FUNCTIONS "

        ''' <summary>
        ''' Checks the header, then handles each data row in turn. A valid row whose name is new is
        ''' added. A row whose name already exists is overwritten, renamed or skipped, depending on
        ''' risposta, which is kept across rows. Rows that fail parsing or validation are logged and
        ''' skipped; they do not stop the import.
        ''' </summary>
        Private Sub doImport(ByVal conn As Connessione, ByVal s As String)
            ' Lines are split on CR+LF or LF (AppendLine in getExportStr writes LF under Mono). Blank
            ' lines are dropped, so the row number i in log messages counts only non-empty lines.
            Dim lines As String() = s.Split(New String() {ControlChars.NewLine, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            ' Cancel as the starting value makes the first duplicate name open the dialog.
            ' Overwrite, Rename and Tralascia apply to one row only, so the next duplicate opens
            ' the dialog again. OverwriteAll and RenameAll are never re-asked, so they hold for
            ' the rest of the file. Tralascia matches no action branch, so that row is left out.
            Dim risposta As frmMsgCopia.FormCopiaReturn = frmMsgCopia.FormCopiaReturn.Cancel

            ' A file with only a header, or with nothing in it, returns here without a log entry
            ' and without refreshing the tree.
            If lines.Length < 2 Then
                Return
            End If

            'Controlla la correttezza del CSV.
            If lines(0).Trim <> IMP_EXP_INTESTAZIONE Then
                mLandadorApplication.Logger.WriteError(TestiCommon.ImportErrorCSV, True)
                Return
            End If

            Dim fieldNum As Integer = IMP_EXP_INTESTAZIONE.Split(New String() {IMP_EXP_SEP}, StringSplitOptions.None).Length

            For i As Integer = 1 To lines.Length - 1
                ' StringSplitOptions.None keeps empty fields, so "A;;B" gives three columns and
                ' every value stays at its position. A row with seven fields has six separators.
                Dim cols As String() = lines(i).Trim.Split(New String() {IMP_EXP_SEP}, StringSplitOptions.None)

                ' The first seven columns (Name to Length) are required. Columns 8 to 10 are
                ' optional, and tryGetVarFromRow gives them defaults when they are missing.
                If cols.Length >= 7 Then

                    Dim errorStr As String = String.Empty
                    Dim var As Variabile = Nothing

                    ' var and errorStr are filled only on the path matching the return value: var
                    ' on True, errorStr on False.
                    If tryGetVarFromRow(cols, var, errorStr) Then
                        If conn.IsPresent(var.Name) Then
                            ' The dialog appears only when no "all" answer is in force.
                            If risposta = frmMsgCopia.FormCopiaReturn.Cancel OrElse risposta = frmMsgCopia.FormCopiaReturn.Overwrite OrElse risposta = frmMsgCopia.FormCopiaReturn.Rename OrElse risposta = frmMsgCopia.FormCopiaReturn.Tralascia Then
                                risposta = frmMsgCopia.ShowFormCopia(var, True, Me)
                            End If

                            If risposta = frmMsgCopia.FormCopiaReturn.Cancel Then
                                ' Cancel leaves the whole import at once: rows already added to
                                ' conn stay there, and the updateTV call at the end shows them.
                                Exit For
                            End If

                            ' Every field except Name is copied onto the existing object, so that
                            ' instance and its place in conn.Variabili are kept.
                            If risposta = frmMsgCopia.FormCopiaReturn.Overwrite OrElse risposta = frmMsgCopia.FormCopiaReturn.OverwriteAll Then
                                Dim wVar As Variabile = conn.GetVariabile(var.Name)
                                wVar.Tipo = var.Tipo
                                wVar.DataBlock = var.DataBlock
                                wVar.Indirizzo = var.Indirizzo
                                wVar.Bit = var.Bit
                                wVar.TipoDati = var.TipoDati
                                wVar.Length = var.Length
                                wVar.RefreshTime = var.RefreshTime
                                wVar.Attivo = var.Attivo
                                wVar.Description = var.Description
                                mLandadorApplication.Modificato = True
                                mLandadorApplication.Logger.WriteInfo(TestiCommon.ImportModify.FormatWith(i, var.Name), True)
                            End If

                            ' The imported object is added as a new variable under a name not yet
                            ' used in the connection, and the original variable stays as it was.
                            If risposta = frmMsgCopia.FormCopiaReturn.Rename OrElse risposta = frmMsgCopia.FormCopiaReturn.RenameAll Then
                                var.Name = conn.GetUniqueVarName(var.Name)
                                conn.Variabili.Add(var)
                                mLandadorApplication.Modificato = True
                                mLandadorApplication.Logger.WriteInfo(TestiCommon.ImportAdd.FormatWith(i, var.Name), True)
                            End If
                        Else
                            conn.Variabili.Add(var)
                            mLandadorApplication.Modificato = True
                            mLandadorApplication.Logger.WriteInfo(TestiCommon.ImportAdd.FormatWith(i, var.Name), True)
                        End If
                    Else
                        ' The error line holds the row number, the reason from tryGetVarFromRow
                        ' and the raw row in quotes.
                        mLandadorApplication.Logger.WriteError(String.Concat(TestiCommon.ImportRow.FormatWith(i), errorStr, " - ", """", lines(i), """"), True)
                    End If
                Else
                    mLandadorApplication.Logger.WriteError(String.Concat(TestiCommon.ImportRow.FormatWith(i), TestiCommon.ImportErrorNum, " - ", """", lines(i), """"), True)
                End If

                ' Lets the window repaint and handle other events between rows during a long
                ' import.
                Application.DoEvents()
            Next

            'Aggiorna il tree per l'inserimento del nodo nella nuova connessione e nella griglia delle connessioni.
            Me.updateTV()
        End Sub

        ''' <summary>
        ''' Validates the columns in a fixed order: Type, DataBlock, Address, DataType, then Bit and
        ''' Length, which depend on DataType, then the optional RefreshTime, Active and Description.
        ''' The first failure sets errorStr and returns False, and var is left unassigned. cols must
        ''' hold at least seven entries, because cols(6) may be read.
        ''' </summary>
        Private Function tryGetVarFromRow(ByVal cols As String(), ByRef var As Variabile, ByRef errorStr As String) As Boolean
            Dim wvar As New Variabile
            wvar.Name = cols(0).Trim

            'Controllo del type.
            Dim type As ProtocolArea
            Dim numeroDB As UShort
            Dim intI As Integer
            Dim datatype As ProtocolDataType
            Try
                ' Enum.Parse matches member names case-sensitively and also accepts a numeric
                ' string. Anything it rejects is caught below and reported as an incompatible
                ' type.
                type = CType(System.Enum.Parse(GetType(ProtocolArea), cols(1).Trim), Byte)
            Catch ex As Exception
                errorStr = String.Concat(TestiComuni.Tipo, TestiCommon.ImportErrorNotCompatible)
                Return False
            End Try
            wvar.Tipo = type

            'Controllo del DBNumber per i DB
            If UInt16.TryParse(cols(2).Trim, numeroDB) Then
                If numeroDB < 1 Then
                    errorStr = ("DB < 1")
                    Return False
                ElseIf numeroDB > 65536 Then
                    errorStr = ("DB > 65536")
                    Return False
                End If
                wvar.DataBlock = numeroDB
            Else
                errorStr = String.Concat("DataBlock", TestiCommon.ImportErrorIntValue)
                Return False
            End If

            'Controllo dell'indirizzo.
            If Integer.TryParse(cols(3).Trim, intI) Then
                If intI < 0 Then
                    errorStr = String.Concat(TestiComuni.Indirizzo, " < 0")
                    Return False
                ElseIf intI > 65535 Then
                    errorStr = String.Concat(TestiComuni.Indirizzo, " > 65535")
                    Return False
                End If
                wvar.Indirizzo = intI
            Else
                errorStr = String.Concat(TestiComuni.Indirizzo, TestiCommon.ImportErrorIntValue)
                Return False
            End If

            'TIpodato
            Try
                datatype = CType(System.Enum.Parse(GetType(ProtocolDataType), cols(5).Trim), Integer)

                ' For Input and Output areas, two ranges of ProtocolDataType are refused. These
                ' ranges depend on the order in which the enum members are declared, so reordering
                ' the enum changes which types this rejects.
                If wvar.Tipo = ProtocolArea.Input OrElse wvar.Tipo = ProtocolArea.Output Then
                    Select Case datatype
                        Case ProtocolDataType.TYPE_S5TIME To ProtocolDataType.TYPE_ARRAY_REAL, ProtocolDataType.TYPE_LTIME_OF_DAY To ProtocolDataType.TYPE_ARRAY_LREAL
                            errorStr = String.Concat(TestiComuni.TipoDato, TestiCommon.ImportErrorNotCompatible)
                            Return False
                    End Select
                End If

            Catch ex As Exception
                errorStr = String.Concat(TestiComuni.TipoDato, TestiCommon.ImportErrorNotCompatible)
                Return False
            End Try
            wvar.TipoDati = datatype


            'Controllo del bit.
            If datatype = ProtocolDataType.TYPE_BOOL Then
                If Integer.TryParse(cols(4).Trim(), intI) Then
                    If intI < 0 Then
                        errorStr = ("Bit < 0")
                        Return False
                    ElseIf intI > 7 Then
                        errorStr = ("Bit > 7")
                        Return False
                    End If
                    wvar.Bit = intI
                Else
                    errorStr = String.Concat("Bit", TestiCommon.ImportErrorIntValue)
                    Return False
                End If
            Else
                wvar.Bit = -1
            End If

            ' A length is required only for strings and the two ranges of array types, and must be
            ' from 1 to Variabile.MaxStringLenght. For other types, Length keeps the value the
            ' Variabile constructor gives it.
            If datatype = ProtocolDataType.TYPE_STRING OrElse _
               (datatype >= ProtocolDataType.TYPE_ARRAY_BYTE AndAlso datatype <= ProtocolDataType.TYPE_ARRAY_REAL) OrElse _
               (datatype >= ProtocolDataType.TYPE_WSTRING AndAlso datatype <= ProtocolDataType.TYPE_ARRAY_LREAL) Then
                If Integer.TryParse(cols(6).Trim(), intI) Then
                    If intI < 1 Then
                        errorStr = String.Concat(TestiCommon.Lunghezza, " < 1")
                        Return False
                    ElseIf intI > Variabile.MaxStringLenght Then
                        errorStr = String.Concat(TestiCommon.Lunghezza, " > ", Variabile.MaxStringLenght)
                        Return False
                    End If
                    wvar.Length = intI
                Else
                    errorStr = String.Concat(TestiCommon.Lunghezza, TestiCommon.ImportErrorIntValue)
                    Return False
                End If
            End If

            'Controllo del  il refresh time.
            If cols.Length >= 8 Then
                If Integer.TryParse(cols(7).Trim(), intI) Then
                    If intI < Variabile.RefreshTimeMin Then
                        errorStr = String.Concat("RefreshTime < ", Variabile.RefreshTimeMin)
                        Return False
                    ElseIf intI > Variabile.RefreshTimeMax Then
                        errorStr = String.Concat("RefreshTime > ", Variabile.RefreshTimeMax)
                        Return False
                    End If
                    wvar.RefreshTime = intI
                Else
                    errorStr = String.Concat("RefreshTime", TestiCommon.ImportErrorIntValue)
                    Return False
                End If
            Else
                wvar.RefreshTime = 1000
            End If

            'Controllo dell'attiva.
            If cols.Length >= 9 Then
                Dim b As Boolean
                If Boolean.TryParse(cols(8).Trim(), b) Then
                    wvar.Attivo = b
                Else
                    wvar.Attivo = True
                End If
            Else
                wvar.Attivo = True
            End If

            'Controllo la description.
            If cols.Length >= 10 Then
                wvar.Description = cols(9).Trim
            Else
                wvar.Description = String.Empty
            End If

            ' var is assigned only here, after every check has passed.
            var = wvar
            Return True
        End Function

        ''' <summary>
        ''' Replaces the current project with an empty one, unless checkModificato returns False, in
        ''' which case nothing changes. The old project is disposed, the name is reset to NO_NAME,
        ''' and the tree and grids are cleared before the new Project is created and the modified
        ''' flag is cleared.
        ''' </summary>
        Private Sub fileNuovo()
            With mLandadorApplication

                'Controlla le modifiche!!!
                If checkModificato() = False Then
                    Exit Sub
                End If

                ' The project is disposed before it is replaced.
                .Progetto.Dispose()
                mNomeFile = NO_NAME
                .VariableProjectName.Value = TestiCommon.SenzaNome
                TV.Nodes.Clear()


                AggiornaGrids()

                .Progetto = New Project
                .Modificato = False

            End With
            Me.updateTV()
        End Sub

#End Region

#Region " Funzioni file "

        ''' <summary>
        ''' The dialog is prefilled with the current folder and file name, without extension, when
        ''' the project has a name. On OK, the chosen path goes into mNomeFile before saving, so it
        ''' stays even if the save fails. Cancel returns False.
        ''' </summary>
        Private Function fileSalvaConNome() As Boolean
            Dim saveFile As New SaveFileDialog

            'Specifichiamo il filtro per i file XML.
            saveFile.Filter = getExtensionFilter()
            saveFile.FilterIndex = 2
            saveFile.RestoreDirectory = True


            If mNomeFile <> NO_NAME Then
                saveFile.InitialDirectory = System.IO.Path.GetDirectoryName(mNomeFile)
                saveFile.FileName = System.IO.Path.GetFileNameWithoutExtension(mNomeFile)
            End If

            'Permette di definire il nome del file da salvare.
            If saveFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                mNomeFile = saveFile.FileName
                Return fileSalva(mNomeFile)
            End If

            saveFile = Nothing

            Return False
        End Function

        ''' <summary>
        ''' A project that has never been named goes through Save As. A named project is saved in
        ''' place.
        ''' </summary>
        Private Function fileSalva() As Boolean
            If mNomeFile = NO_NAME Then
                Return fileSalvaConNome()
            Else
                Return fileSalva(mNomeFile)
            End If
        End Function

        ''' <summary>
        ''' Returns True only when Project.Save succeeds. Only then are the displayed name, the
        ''' modified flag and the recent-files list updated. A failure is logged and shown to the
        ''' user, and the False result lets checkModificato stop the action that called it.
        ''' </summary>
        Private Function fileSalva(ByVal file As String) As Boolean
            Dim ini As New Landador.Configurazione.INI

            With mLandadorApplication
                Try
                    .Progetto.Save(file)
                    .VariableProjectName.Value = file
                    .Modificato = False

                    aggiornaFileRecenti(file)

                    mLandadorApplication.Logger.WriteInfo(TestiCommon.ProjectSaved.FormatWith(mLandadorApplication.Progetto.File), True)

                Catch ex As Exception
                    .Logger.WriteException(ex.ToString, True)
                    System.Windows.Forms.MessageBox.Show(TestiCommon.ErrorWriteFile, "S7.Net to Modbus", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Return False
                End Try

            End With

            Return True
        End Function

        ''' <summary>
        ''' Returns True when the caller may go on and discard the current project. Unmodified means
        ''' True with no prompt. Yes returns the result of saving, so a cancelled or failed save
        ''' blocks the caller. No returns True and discards the changes. Cancel returns False.
        ''' </summary>
        Private Function checkModificato() As Boolean

            If mLandadorApplication.Modificato Then
                Select Case MsgBox(TestiCommon.strModifiche, MsgBoxStyle.Information Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, TestiCommon.strModifiche2)
                    Case MsgBoxResult.Yes
                        Return fileSalva()

                    ' A VB Case does not fall into the next one, so No leaves the Select and
                    ' reaches the final Return True.
                    Case MsgBoxResult.No
                    Case MsgBoxResult.Cancel
                        Return False
                End Select
            End If

            Return True
        End Function

        ''' <summary>
        ''' The prompt runs once here. Modificato is then cleared so that the checkModificato call
        ''' inside fileNuovo does not ask again. The wait cursor is shown while loading.
        ''' </summary>
        Private Sub fileApri(ByVal f As String)
            If Me.checkModificato() = False Then
                Return
            End If

            mLandadorApplication.Modificato = False

            Cursor.Current = Cursors.WaitCursor

            Me.fileNuovo()

            'Inizio la lettura dei drivers e del file di configurazione.
            If leggiFileConfigurazione(f) = False Then
                mLandadorApplication.Modificato = False
                Me.fileNuovo()
            End If

            updateTV()

            Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' mNomeFile, the shown name and the recent files are updated only after Project.Restore
        ''' succeeds. On an exception the error is logged, a message box is shown and False is
        ''' returned.
        ''' </summary>
        Private Function leggiFileConfigurazione(ByVal file As String) As Boolean
            With mLandadorApplication
                Try
                    'Leggi il file di progetto.
                    .Progetto = Project.Restore(file)
                    mNomeFile = file
                    .VariableProjectName.Value = file
                    .Modificato = False

                    aggiornaFileRecenti(file)

                    updateDateTimeFormat()

                    .Logger.WriteInfo(TestiCommon.ProjectLoad.FormatWith(file), True)

                    Return True
                Catch ex As Exception
                    .Logger.WriteError(ex.ToString, True)
                    System.Windows.Forms.MessageBox.Show(TestiCommon.ErrorReadFile, "S7.Net to Modbus", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

                    Return False
                End Try
            End With

        End Function

#End Region

#Region " Menu Edit "

        ''' <summary>
        ''' Opens the properties of whatever has focus. For a grid, the top row of the current
        ''' selection is used.
        ''' </summary>
        Private Sub msEditProprietà_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msEditProprietà.Click
            If Me.ActiveControl Is TV Then
                TV_Proprietà()
            ElseIf Me.ActiveControl Is grdVariabili Then
                varPropertyFromRow(grdVariabili.Selection.TopRow)
                Return
            ElseIf Me.ActiveControl Is grdConnessioni Then
                connPropertyFromRow(grdConnessioni.Selection.TopRow)
                Return
            End If
        End Sub

        ''' <summary>
        ''' Decides what to delete from the control that has focus. Any exception is logged rather
        ''' than shown. After any case, including None, the project's mappings are checked again.
        ''' </summary>
        Private Sub msEditElimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msEditElimina.Click
            Try
                Select Case getSelectedControl()
                    Case frmMain.SelectedControl.PLC
                        Dim nodoConn As NodoConnessione = getSelectedNodeConnessione()

                        If nodoConn IsNot Nothing Then
                            eliminaConnessione(nodoConn)
                            updateTV()
                            mLandadorApplication.Modificato = True
                        End If

                    Case frmMain.SelectedControl.Area
                        Dim n As TreeNode = TV.SelectedNode
                        Dim conn As Connessione = DirectCast(n.Parent, NodoConnessione).Connessione
                        Dim vars As IList(Of Variabile) = conn.Variables(n.Name)

                        For Each v As Variabile In vars
                            conn.Variabili.Remove(v)
                        Next

                        ' Rebuilds the connection's area nodes after its variables were removed.
                        DirectCast(TV.SelectedNode.Parent, NodoConnessione).UpdateSubNodes()
                        updateTV()
                        mLandadorApplication.Modificato = True

                    Case frmMain.SelectedControl.Variables
                        Dim cr As CellRange = grdVariabili.Selection
                        If cr.IsValid Then
                            Dim i As Integer
                            Dim c As NodoConnessione = Me.getSelectedNodeConnessione()
                            Dim conn As Connessione = c.Connessione

                            ' Row 0 is skipped as the header. A row counts as selected when its
                            ' cell in column 0 is selected, and each such row is mapped back to
                            ' its variable through getVariableFromRow.
                            For i = grdVariabili.Rows.Count - 1 To 1 Step -1
                                If grdVariabili.IsCellSelected(i, 0) Then
                                    conn.Variabili.Remove(getVariableFromRow(i))
                                End If
                            Next

                            ' The current row is read before UpdateSubNodes refreshes the grid,
                            ' then clamped to the new last row. For example, with Row 9 before and
                            ' 7 rows after, the new row is 6. It is set only when it is above the
                            ' fixed rows.
                            Dim newSel As Integer = grdVariabili.Row
                            c.UpdateSubNodes()
                            If newSel > grdVariabili.Rows.Count - 1 Then
                                newSel = grdVariabili.Rows.Count - 1
                            End If
                            If newSel > grdVariabili.Rows.Fixed Then
                                grdVariabili.Row = newSel
                            End If

                            mLandadorApplication.Modificato = True
                        End If

                End Select

                mLandadorApplication.Progetto.CheckMappings()
            Catch ex As Exception
                mLandadorApplication.Logger.WriteException(ex.ToString, True)
            End Try
        End Sub

        ''' <summary>
        ''' Removes the connection from the project and its node from the tree. The grids are reset
        ''' only when no connection nodes remain.
        ''' </summary>
        Private Sub eliminaConnessione(ByVal nodoConn As NodoConnessione)
            Dim conn As Connessione = nodoConn.Connessione
            'Remove Connessione from Progetto.Connessioni and treeview
            mLandadorApplication.Progetto.Connessioni.Remove(conn)
            TV.Nodes.Remove(nodoConn)
            'se non ci sono più PLC nel TreeView allora resetto le grid variabili e connessioni
            If TV.Nodes.Count = 0 Then
                AggiornaGrids()
            End If
        End Sub

        ''' <summary>
        ''' Clears the clipboard, then fills it with deep clones, so later edits to the originals do
        ''' not change what will be pasted. It ends up holding one Connessione or a list of
        ''' Variabile, or nothing when getSelectedControl returns None.
        ''' </summary>
        Private Sub msEditCopia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msEditCopia.Click
            mAppunti.Clear()
            Dim conn As NodoConnessione
            Select Case getSelectedControl()
                Case SelectedControl.PLC
                    conn = DirectCast(TV.SelectedNode, NodoConnessione)
                    mAppunti.Add(conn.Connessione.DeepClone)

                Case SelectedControl.Area

                    Dim conn2 As Connessione = DirectCast(TV.SelectedNode.Parent, NodoConnessione).Connessione
                    Dim vars As IList(Of Variabile) = conn2.Variables(TV.SelectedNode.Name)

                    For i As Integer = 0 To vars.Count - 1
                        mAppunti.Add(vars.Item(i).DeepClone)
                    Next

                Case SelectedControl.Variables
                    Dim sVar As IList(Of Variabile) = SelectedVars

                    For i As Integer = 0 To sVar.Count - 1
                        mAppunti.Add(sVar.Item(i).DeepClone)
                    Next
            End Select

            aggiornaMenuEdit()
        End Sub

        ''' <summary>
        ''' Cut is Copy followed by Delete. Both decide what to act on through getSelectedControl,
        ''' so focus must not move between the two clicks. For the variables grid, cut runs only
        ''' when the selection is valid.
        ''' </summary>
        Private Sub msEditTaglia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msEditTaglia.Click
            If getSelectedControl() <> SelectedControl.Variables OrElse grdVariabili.Selection.IsValid Then
                msEditCopia.PerformClick()
                msEditElimina.PerformClick()
            End If
        End Sub

        ''' <summary>
        ''' Branches on the runtime type name of the first clipboard item. The clipboard is never
        ''' emptied here, and each paste clones again, so the same content can be pasted many times.
        ''' Modificato is set only when something was actually pasted.
        ''' </summary>
        Private Sub msEditIncolla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msEditIncolla.Click
            If mAppunti.Count = 0 OrElse TV.SelectedNode Is Nothing Then Exit Sub

            Select Case mAppunti.Item(0).GetType.Name
                Case "Connessione"
                    Dim conn As Connessione = DirectCast(mAppunti.Item(0), Connessione).DeepClone
                    ' The connection name is made unique within the project before it is added.
                    conn.Name = Me.mLandadorApplication.Progetto.GetUniqueConnName(conn.Name)
                    AddConnessione(conn)

                Case "Variabile"
                    Dim conn As Connessione
                    Dim pasted As Variabile = Nothing

                    ' Variables go into the selected connection, or into the parent connection of
                    ' a selected area node. Any other node cancels the paste.
                    If IsNodoConnessione(TV.SelectedNode) Then
                        conn = DirectCast(TV.SelectedNode, NodoConnessione).Connessione
                    ElseIf IsNodoArea(TV.SelectedNode) Then
                        conn = DirectCast(TV.SelectedNode.Parent, NodoConnessione).Connessione
                    Else
                        Exit Sub
                    End If

                    For Each var As Variabile In mAppunti
                        ' Each pasted variable is a fresh clone with a name made unique within the
                        ' target connection. pasted ends up holding the last one pasted.
                        pasted = var.DeepClone
                        pasted.Name = conn.GetUniqueVarName(pasted.Name)
                        conn.Variabili.Add(pasted)
                    Next var

                    AggiornaGrids()

                    Try

                        ' The row to select is the last pasted variable's Index plus one, the same
                        ' offset as the delete loop, which starts at row 1. Selection errors are
                        ' ignored, because the variables are already added.
                        If pasted IsNot Nothing AndAlso pasted.Index <> -1 Then GridSelection(pasted.Index + 1)

                    Catch ex As Exception

                    End Try

                Case Else
                    Exit Sub

            End Select

            mLandadorApplication.Modificato = True
        End Sub


        ''' <summary>
        ''' Adds the connection to the project and to the tree as a new expanded node, and builds
        ''' its area nodes.
        ''' </summary>
        Public Sub AddConnessione(ByVal conn As Connessione)
            mLandadorApplication.Progetto.Connessioni.Add(conn)

            Dim n As New NodoConnessione(conn)
            TV.Nodes.Add(n)
            n.UpdateSubNodes() ' the pasted connection's area nodes, and the grids
            n.Expand()
        End Sub

        ''' <summary>
        ''' Tree focus decides first: a connection node, an area node or no match. Otherwise the
        ''' variables grid, or the tab control showing its tab, means Variables. The connections
        ''' grid, or its tab, means PLC. Delete then still takes the connection from the tree
        ''' selection.
        ''' </summary>
        Private Function getSelectedControl() As SelectedControl
            If TV.ContainsFocus Then
                If TV.SelectedNode Is Nothing Then
                    Return SelectedControl.None
                ElseIf IsNodoConnessione(TV.SelectedNode) Then
                    Return SelectedControl.PLC
                ElseIf IsNodoArea(TV.SelectedNode) Then
                    Return SelectedControl.Area
                End If

                Return SelectedControl.None
            End If

            If Me.ActiveControl Is grdVariabili OrElse (Me.ActiveControl Is TabControl AndAlso TabControl.SelectedTab Is tpVariabili) Then
                Return SelectedControl.Variables
            ElseIf Me.ActiveControl Is grdConnessioni OrElse (Me.ActiveControl Is TabControl AndAlso TabControl.SelectedTab Is tpConnessioni) Then
                Return SelectedControl.PLC
            End If

            Return SelectedControl.None
        End Function

        ''' <summary>
        ''' Same mapping as the tree branch of getSelectedControl, but without needing the tree to
        ''' have focus.
        ''' </summary>
        Private Function getSelectedNode() As SelectedControl
            If TV.SelectedNode Is Nothing Then
                Return SelectedControl.None
            ElseIf IsNodoConnessione(TV.SelectedNode) Then
                Return SelectedControl.PLC
            ElseIf IsNodoArea(TV.SelectedNode) Then
                Return SelectedControl.Area
            Else
                Return SelectedControl.None
            End If
        End Function

        ''' <summary>
        ''' For an area node this returns its parent connection node. It returns Nothing when no
        ''' node is selected or the node is of another kind.
        ''' </summary>
        Private Function getSelectedNodeConnessione() As NodoConnessione
            If TV.SelectedNode Is Nothing Then
                Return Nothing
            ElseIf IsNodoConnessione(TV.SelectedNode) Then
                Return DirectCast(TV.SelectedNode, NodoConnessione)
            ElseIf IsNodoArea(TV.SelectedNode) Then
                Return DirectCast(TV.SelectedNode.Parent, NodoConnessione)
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

End Namespace
