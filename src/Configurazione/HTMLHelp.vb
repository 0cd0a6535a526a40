' Stand-in for the HTML Help (CHM) viewer, which these machines lack: a topic is opened as a
' plain file with the system's opener, else the user is told that help is not available.

Namespace Configurazione

    Public Class HTMLHelp
        Private ReadOnly mHelpFile As String

        ''' <param name="helpFile">Folder holding the topic files (e.g. Default.htm, MBS/ModbusSlave.htm).</param>
        Public Sub New(helpFile As String)
            mHelpFile = helpFile
        End Sub

        Public Sub VisualizzaTopic(topic As String, owner As IWin32Window)
            Dim file As String = IO.Path.Combine(mHelpFile, topic.Replace("\"c, IO.Path.DirectorySeparatorChar))
            Try
                If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException(file)
                Process.Start(New ProcessStartInfo(file) With {.UseShellExecute = True})
            Catch ex As Exception
                MessageBox.Show(owner, "Help is not available: " & topic, App.Descrizione, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>The opened topics belong to their own viewer: nothing to close.</summary>
        Public Sub Chiudi()
        End Sub
    End Class

End Namespace
