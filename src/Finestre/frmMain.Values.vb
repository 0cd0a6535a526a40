' Manages the grid column of new variable values: it loads them from a saved file, writes them to
' the driver for all rows or only selected rows, or clears them. It also restores settings and
' opens a project when the form loads. Loading, writing and clearing set the shared mWriteDisabled
' flag before editing grid cells. Each then resets bsVariabile and refreshes the label that shows
' the selected connection's values file. Each loaded value is stored on its row twice: the
' InstantaneousValue object as user data, which writing reads back, and its text for display.
Imports Landador.Driver
Imports Landador.Extensions

Namespace Finestre
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Enum"
    Private Enum SelectedControl
        None
        PLC
        Variables
        Area
    End Enum

#End Region

#Region "Value Methods"

    ''' <summary>
    ''' Matches saved values to grid rows through getVariableFromRow and valoriLetti.GetValue, so
    ''' rows with no saved value stay as they are. Nothing is written to the driver here;
    ''' scriviValori does that later from the user data.
    ''' </summary>
    Private Sub caricaValori(ByVal file As String)
        Dim totByte As Integer

        ' carica i valori letti
        Dim nodo = getSelectedNodeConnessione()
        ' Without a selected connection there is nowhere to record the file, so nothing is loaded.
        If nodo Is Nothing Then Return

        Dim licenseOK = mLandadorApplication.License.LicenzaOK

        Try
            Dim valoriLetti As InstantaneousValues = InstantaneousValues.Restore(file)

            mWriteDisabled = True

            ' Rows start at 1, so row 0 is never treated as a variable.
            For i As Integer = 1 To Me.grdVariabili.Rows.Count - 1
                Dim _var = Me.getVariableFromRow(i)

                Dim letturaIst As InstantaneousValue = valoriLetti.GetValue(_var)
                If letturaIst IsNot Nothing Then
                    'controllare se indirizzo e bit corrispondono
                    If letturaIst.Indirizzo <> _var.Indirizzo OrElse letturaIst.Bit <> _var.Bit Then
                        ' Yes loads the value even though the address or bit differs, No skips
                        ' only this variable, and Cancel stops the loop. Values already placed are
                        ' kept, and the file is still recorded below.
                        Select Case MessageBox.Show(Risorse.TestiS7.ValoreIndirizzoDiverso.FormatWith(_var.Name), "S7.Net to Modbus", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                            Case Windows.Forms.DialogResult.Cancel
                                Exit For
                            Case Windows.Forms.DialogResult.No
                                Continue For
                        End Select
                    End If

                    ' The running total counts the raw bytes of every value accepted so far. For
                    ' example, three 4-byte values give 12. Without a valid license, the value
                    ' that pushes the total past MAX_FILE_RECENTI is not placed, and loading stops
                    ' there.
                    totByte += letturaIst.ValueToByte.Length
                    If Not licenseOK AndAlso totByte > MAX_FILE_RECENTI Then
                        MessageBox.Show(Risorse.TestiS7.Demo20Byte, "S7.Net to Modbus", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit For
                    End If

                    Me.grdVariabili.SetUserData(i, grdVariabiliCols.NuovoValore, letturaIst)
                    Me.grdVariabili.SetData(i, grdVariabiliCols.NuovoValore, letturaIst.ValueToString)
                End If
            Next

            ' The project is marked modified only when the connection's file path actually
            ' changes, so reloading the same file leaves it unmodified.
            If nodo.Connessione.FileS7Val <> file Then
                nodo.Connessione.FileS7Val = file
                'aggiorno solo se lo è effetivamente
                mLandadorApplication.Modificato = True
            End If

        Catch ex As Exception
            ' An error from Restore or from the grid is logged and ends the load; the binding
            ' reset and label refresh below still run.
            mLandadorApplication.Logger.WriteException(ex.Message, True)
            mWriteDisabled = False
        End Try

        Me.bsVariabile.ResetBindings(False)

        Me.updateSalvataggioValori(False)
    End Sub

    Private Sub btnScriviValori_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScriviValori.Click
        Me.scriviValori(False)
    End Sub
    Private Sub btnScriviValoriSoloRighe_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScriviValoriSoloRighe.Click
        Me.scriviValori(True)
    End Sub

    ''' <summary>
    ''' With righeSelezionate, only rows whose column 0 cell is selected are written. Otherwise
    ''' every row holding a loaded value is written.
    ''' </summary>
    Private Sub scriviValori(ByVal righeSelezionate As Boolean)
        ' scrive i valori letti
        mWriteDisabled = True
        For i As Integer = 1 To Me.grdVariabili.Rows.Count - 1
            If Not righeSelezionate OrElse Me.grdVariabili.IsCellSelected(i, 0) Then
                Dim _var = Me.getVariableFromRow(i)
                ' This is the user data stored by caricaValori; rows with Nothing have no pending
                ' value and are left alone.
                Dim nuoviValori = Me.grdVariabili.GetUserData(i, grdVariabiliCols.NuovoValore)
                If nuoviValori IsNot Nothing Then
                    Dim letturaIst As InstantaneousValue = CType(nuoviValori, InstantaneousValue)
                    Try
                        ' A saved BOOL is one byte, 0 or 1, whatever its bit.
                        Dim valore = If(_var.TipoDati = ProtocolDataType.TYPE_BOOL, BitConverter.ToBoolean(letturaIst.ValueToByte, 0), _var.ByteToValore(letturaIst.ValueToByte))
                        ' A failed write is only logged, and the row's pending value is still
                        ' cleared below, so it is not retried.
                        _var.WriteValue(valore)

                    Catch ex As Exception
                        mLandadorApplication.Logger.WriteException(ex.Message, True)
                    End Try
                    Me.grdVariabili.SetUserData(i, grdVariabiliCols.NuovoValore, Nothing)
                    Me.grdVariabili.SetData(i, grdVariabiliCols.NuovoValore, String.Empty)
                End If
            End If
        Next

        mWriteDisabled = False

        Me.bsVariabile.ResetBindings(False)
        Me.updateSalvataggioValori(False)
    End Sub

    Private Sub btnCancellaNuoviValori_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancellaNuoviValori.Click
        Me.cancellaValori()
    End Sub
    ''' <summary>
    ''' Drops every pending value without writing it, using the same two cells that caricaValori
    ''' fills.
    ''' </summary>
    Private Sub cancellaValori()
        mWriteDisabled = True
        For i As Integer = 1 To Me.grdVariabili.Rows.Count - 1
            Me.grdVariabili.SetUserData(i, grdVariabiliCols.NuovoValore, Nothing)
            Me.grdVariabili.SetData(i, grdVariabiliCols.NuovoValore, String.Empty)
        Next

        mWriteDisabled = False

        Me.bsVariabile.ResetBindings(False)

        Me.updateSalvataggioValori(False)

    End Sub

    ''' <summary>
    ''' Passing False leaves mWriteDisabled unchanged, which is how every caller in this file uses
    ''' it.
    ''' </summary>
    Private Sub updateSalvataggioValori(ByVal resetWriteDisabled As Boolean)
        Dim nodo = getSelectedNodeConnessione()
        Me.lblFileValoriAttuale.Text = If(nodo Is Nothing, String.Empty, nodo.Connessione.FileS7Val)
        If resetWriteDisabled Then mWriteDisabled = False
    End Sub

#End Region

    Private Async Sub msAiuto_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles msAiuto.DropDownOpened
        Await mLandadorApplication.License.CheckIfLicenseIsValid()
    End Sub

    Private Async Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.loadMenuIcons(False)
        Me.init()
        Me.rendering()

        Me.msFileGeneraDBF.Visible = False
        Me.msFileSep2.Visible = AssemblyVersion.ImportEnabled
        Me.msFileImporta.Visible = AssemblyVersion.ImportEnabled
        Me.msFileEsporta.Visible = AssemblyVersion.ImportEnabled

        ' Recent files are loaded before the settings block, which reads FileRecenti(0) as the
        ' last project.
        Me.FileRecenti = mLandadorApplication.Setting.FileRecenti

        With mLandadorApplication.Setting
            Me.msStrumentiAvvio.Checked = .Avviato
            Me.msStrumentiExitWithNoClient.Checked = False
            ' With no recent file to reopen, both last-project loading and reduced startup are
            ' switched off and kept in the settings.
            If .CaricaUltimaConf Then
                If .FileRecenti.Count > 0 Then
                    mNomeFile = .FileRecenti(0).ToString()
                Else
                    .CaricaUltimaConf = False
                    .AvviaRidotto = False
                End If
            End If
            Me.msStrumentiUltimoProgetto.Checked = .CaricaUltimaConf
            Me.msStrumentiRidotto.Checked = .AvviaRidotto
            Me.msStrumentiSimulation.Checked = .Simulation
            Me.msStrumentiTopMost.Checked = .TopMost
            Me.TopMost = .TopMost
        End With

        With mLandadorApplication
            .InitTags()
            If .Setting.AvviaRidotto Then
                ' Reduced startup places the window far off screen in the normal state, and saved
                ' window settings are not applied.
                Me.Left = -32000
                Me.Top = -32000
                Me.WindowState = FormWindowState.Normal
            Else
                mSettingsReaded = True
                ' Any error while applying saved window settings is ignored, so the form keeps its
                ' default placement.
                Try
                    If .Setting.SettingsFinestra IsNot Nothing Then
                        Me.Impostazioni = .Setting.SettingsFinestra
                    Else
                        Me.StartPosition = FormStartPosition.WindowsDefaultLocation
                        Me.WindowState = FormWindowState.Normal
                    End If
                Catch ex As Exception
                End Try
            End If
        End With

        ' The checkbox mirrors CaricaUltimaConf, so mNomeFile is the first recent file here;
        ' otherwise a new project is created.
        If Me.msStrumentiUltimoProgetto.Checked Then
            Me.fileApri(mNomeFile)
        Else
            Me.msFileNuovo.PerformClick()
        End If

        ' Automatic start happens only when the last project was reopened, never on a blank new
        ' project.
        If Me.msStrumentiAvvio.Checked AndAlso Me.msStrumentiUltimoProgetto.Checked Then
            Me.msStart.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Values are grid column indexes from 0 (Status) to 12 (Description). For example, NuovoValore
    ''' is column 3, which holds the pending values.
    ''' </summary>
    Private Enum grdVariabiliCols
        Status
        Name
        Valore
        NuovoValore
        CurrentRefreshTime
        LastReadTime
        Indirizzo
        TipoDati
        Lunghezza
        Scalata
        Attivo
        Sottoscritta
        Description
    End Enum

    ''' <summary>
    ''' Column indexes of grdConnessioni that are read-only while the driver runs (Name,
    ''' HostRemoto, PortaRemota).
    ''' </summary>
    Private Enum grdConnessioniCols
        Name = 1
        HostRemoto = 2
        PortaRemota = 3
    End Enum

    ''' <summary>
    ''' Data types whose Value is a Date (S7 DTL and DATE_AND_TIME).
    ''' </summary>
    Private Enum TipoValore
        Time = ProtocolDataType.TYPE_DTL
        S7DateTime = ProtocolDataType.TYPE_DATE_AND_TIME
    End Enum
End Class
End Namespace
