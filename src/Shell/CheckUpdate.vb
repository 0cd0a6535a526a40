' Stand-in for the maker's update service, which cannot be reached from here: it only says so.

Namespace Update

    Public NotInheritable Class CheckUpdate
        Public Shared Sub ShowUpdateForm(product As Guid, owner As IWin32Window)
            MessageBox.Show(owner, "No update service can be reached.", Configurazione.App.Descrizione, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class

End Namespace
