' Stand-in: reading a STEP 7 classic project (*.s7p) needs the engineering tool's project
' database, which no package here can read. This stand-in says so and returns Nothing, which the
' caller takes as a cancelled import.
Imports Landador.S7Project.DataSet

Namespace S7Project

    Public NotInheritable Class Projects

        Public Shared Function ShowS7ProjectForm(owner As IWin32Window, file As String, flag As Boolean) As VariablesDS.VariablesDataTable
            MessageBox.Show(owner, "Reading STEP 7 projects (" & IO.Path.GetFileName(file) & ") is not available here: import the DB sources (*.db) instead.", Configurazione.App.Nome, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End Function

    End Class

End Namespace
