Namespace Finestre
    ''' <summary>
    ''' Asks what to do with a variable whose name is already in the connection (CSV import and S7
    ''' import): overwrite, rename or skip it, or the same for all the next ones, or cancel.
    ''' Built in code; closing the window answers Cancel.
    ''' </summary>
    Friend Class frmMsgCopia
        Inherits System.Windows.Forms.Form

        Public Enum FormCopiaReturn
            Cancel
            Overwrite
            OverwriteAll
            Rename
            RenameAll
            Tralascia
            TralasciaAll
        End Enum

        ''' <summary>
        ''' Stays Cancel unless a button's Click handler sets it, so ShowFormCopia returns Cancel
        ''' when the window is closed from its title bar.
        ''' </summary>
        Private mRisposta As FormCopiaReturn = FormCopiaReturn.Cancel

        ''' <param name="tutti">True also shows the "all" answers.</param>
        Public Shared Function ShowFormCopia(ByVal var As Driver.Variabile, ByVal tutti As Boolean, ByVal owner As IWin32Window) As FormCopiaReturn
            ' The answer is read after ShowDialog returns but before the Using block disposes the
            ' form.
            Using f As New frmMsgCopia(var.Name, tutti)
                f.ShowDialog(owner)
                Return f.mRisposta
            End Using
        End Function

        Private Sub New(ByVal nome As String, ByVal tutti As Boolean)
            ' Every UI language other than English gets the Italian texts, so "de" shows Italian
            ' and only "en" shows English.
            Dim it As Boolean = Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName <> "en"
            Text = "Landador"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(332, 190)
            Controls.Add(New Label With {.Bounds = New Rectangle(12, 12, 308, 36),
                .Text = If(it, "La variabile """ & nome & """ esiste già. Cosa fare?", "The variable """ & nome & """ already exists. What to do?")})
            aggiungi(If(it, "Sovrascrivi", "Overwrite"), FormCopiaReturn.Overwrite, 0, 0, True)
            ' When tutti is False the "all" buttons are still created but hidden, which leaves
            ' empty slots in the right column.
            aggiungi(If(it, "Sovrascrivi tutte", "Overwrite all"), FormCopiaReturn.OverwriteAll, 1, 0, tutti)
            aggiungi(If(it, "Rinomina", "Rename"), FormCopiaReturn.Rename, 0, 1, True)
            aggiungi(If(it, "Rinomina tutte", "Rename all"), FormCopiaReturn.RenameAll, 1, 1, tutti)
            aggiungi(If(it, "Tralascia", "Skip"), FormCopiaReturn.Tralascia, 0, 2, True)
            aggiungi(If(it, "Tralascia tutte", "Skip all"), FormCopiaReturn.TralasciaAll, 1, 2, tutti)
            ' The CancelButton property makes Escape click this button, which also answers Cancel
            ' and closes the window.
            CancelButton = aggiungi(If(it, "Annulla", "Cancel"), FormCopiaReturn.Cancel, 1, 3, True)
        End Sub

        Private Function aggiungi(ByVal testo As String, ByVal risposta As FormCopiaReturn, ByVal col As Integer, ByVal riga As Integer, ByVal visibile As Boolean) As Button
            ' The grid has two columns 158 apart and rows 32 apart. For Cancel (col 1, row 3) the
            ' button sits at x 170 and y 150, so it ends at 320 by 176, inside the 332 by 190
            ' client area.
            Dim btn As New Button With {.Text = testo, .Bounds = New Rectangle(12 + col * 158, 54 + riga * 32, 150, 26), .Visible = visibile}
            ' Each button's handler keeps its own risposta, and Close ends the modal ShowDialog.
            AddHandler btn.Click, Sub()
                                      mRisposta = risposta
                                      Close()
                                  End Sub
            Controls.Add(btn)
            Return btn
        End Function

    End Class
End Namespace
