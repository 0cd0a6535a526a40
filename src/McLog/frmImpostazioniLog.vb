Namespace McLog

    ''' <summary>The log settings dialog of Log.ShowSettingForm, built in code.</summary>
    Friend Class frmImpostazioniLog
        Inherits Form

        ''' <summary>
        ''' The settings object passed in is edited in place, but only by daForm when OK is pressed;
        ''' Cancel and closing the dialog leave it unchanged.
        ''' </summary>
        Private ReadOnly mImp As ImpostazioniLog
        Private ReadOnly tbl As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        ''' <summary>
        ''' The index order Info, Error, Exception, Trace, Data must match the arrays in aForm and
        ''' daForm.
        ''' </summary>
        Private ReadOnly chkLivelli() As CheckBox = {New CheckBox With {.Text = "Info"}, New CheckBox With {.Text = "Error"},
            New CheckBox With {.Text = "Exception"}, New CheckBox With {.Text = "Trace"}, New CheckBox With {.Text = "Data (frames)"}}
        Private ReadOnly txtFileNome As New TextBox With {.Width = 260}
        ''' <summary>
        ''' The range is 0 to 1048576 KB; aForm assigns FileMaxKB directly to Value, and
        ''' NumericUpDown throws if that value is outside this range.
        ''' </summary>
        Private ReadOnly nudFileMax As New NumericUpDown With {.Maximum = 1048576}
        ''' <summary>
        ''' The number of files is limited to 1..100; as with the size, a loaded value outside this
        ''' range makes the Value assignment throw.
        ''' </summary>
        Private ReadOnly nudFileNumero As New NumericUpDown With {.Minimum = 1, .Maximum = 100}
        Private ReadOnly chkConsole As New CheckBox With {.Text = "Console", .AutoSize = True}
        Private ReadOnly chkLogServer As New CheckBox With {.Text = "Send to the service clients", .AutoSize = True}

        ''' <summary>
        ''' The show flags only decide which optional rows and buttons are added. The hidden
        ''' controls still exist: aForm fills them and daForm copies them back, so settings that are
        ''' not shown go back to the object with the values they were loaded with.
        ''' </summary>
        Public Sub New(imp As ImpostazioniLog, help As Configurazione.HTMLHelp, helpPrefix As String, showFileMax As Boolean, showFileNome As Boolean,
                       showFileNumero As Boolean, showReset As Boolean, showConsole As Boolean, showLogServer As Boolean)
            mImp = imp
            Text = "Log"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
            AutoSize = True : AutoSizeMode = AutoSizeMode.GrowAndShrink
            StartPosition = FormStartPosition.CenterParent
            ' Each level check box gets its own row in column 1 with no label.
            For Each c As CheckBox In chkLivelli
                riga(Nothing, c)
            Next
            If showFileNome Then riga("File", txtFileNome)
            If showFileMax Then riga("Max size (KB)", nudFileMax)
            If showFileNumero Then riga("Files", nudFileNumero)
            If showConsole Then riga(Nothing, chkConsole)
            If showLogServer Then riga(Nothing, chkLogServer)

            ' With RightToLeft the first control added is placed rightmost: Cancel, then OK to its
            ' left, then Reset and ? if they are present.
            Dim pulsanti As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
            Dim btnAnnulla As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim btnOK As New Button With {.Text = "OK"}
            ' OK has no DialogResult of its own, so the handler can first copy the controls into
            ' mImp; setting the form's DialogResult afterwards closes the modal dialog.
            AddHandler btnOK.Click, Sub()
                                        daForm()
                                        DialogResult = DialogResult.OK
                                    End Sub
            pulsanti.Controls.AddRange({btnAnnulla, btnOK})
            If showReset Then
                Dim btnReset As New Button With {.Text = "Reset"}
                ' Reset loads the defaults of a fresh ImpostazioniLog into the controls only; mImp
                ' takes them only if OK follows.
                AddHandler btnReset.Click, Sub() aForm(New ImpostazioniLog)
                pulsanti.Controls.Add(btnReset)
            End If
            If help IsNot Nothing Then
                Dim btnHelp As New Button With {.Text = "?"}
                ' The help topic name is the caller's prefix followed by "Log.htm".
                AddHandler btnHelp.Click, Sub() help.VisualizzaTopic(helpPrefix & "Log.htm", Nothing)
                pulsanti.Controls.Add(btnHelp)
            End If
            ' The button row goes below every settings row, at the current RowCount, and spans
            ' both columns.
            tbl.Controls.Add(pulsanti, 0, tbl.RowCount)
            tbl.SetColumnSpan(pulsanti, 2)
            Controls.Add(tbl)
            ' Enter triggers OK, so it also saves the settings; Esc triggers Cancel.
            AcceptButton = btnOK : CancelButton = btnAnnulla
            ' The controls are loaded last, once every one of them exists.
            aForm(imp)
        End Sub

        Private Sub riga(etichetta As String, c As Control)
            ' With no label, column 0 of the row stays empty.
            If etichetta IsNot Nothing Then tbl.Controls.Add(New Label With {.Text = etichetta, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, tbl.RowCount)
            tbl.Controls.Add(c, 1, tbl.RowCount)
            ' The row index is read before this increment, so each call places its controls one
            ' row below the previous call.
            tbl.RowCount += 1
        End Sub

        Private Sub aForm(imp As ImpostazioniLog)
            ' The order of this array must match chkLivelli, because the values are assigned by
            ' index.
            Dim livelli() As Boolean = {imp.Info, imp.Errori, imp.Eccezioni, imp.Trace, imp.Dati}
            For i As Integer = 0 To livelli.Length - 1
                chkLivelli(i).Checked = livelli(i)
            Next
            txtFileNome.Text = imp.FileNome
            nudFileMax.Value = imp.FileMaxKB
            nudFileNumero.Value = imp.FileNumero
            chkConsole.Checked = imp.Console
            chkLogServer.Checked = imp.LogServer
        End Sub

        Private Sub daForm()
            With mImp
                .Info = chkLivelli(0).Checked
                .Errori = chkLivelli(1).Checked
                .Eccezioni = chkLivelli(2).Checked
                .Trace = chkLivelli(3).Checked
                .Dati = chkLivelli(4).Checked
                .FileNome = txtFileNome.Text
                ' Value is kept within 0..1048576 by the control's range, so the conversion to
                ' Integer cannot overflow.
                .FileMaxKB = CInt(nudFileMax.Value)
                .FileNumero = CInt(nudFileNumero.Value)
                .Console = chkConsole.Checked
                .LogServer = chkLogServer.Checked
            End With
        End Sub

    End Class

End Namespace
