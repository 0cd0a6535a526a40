Namespace Utils

    Public NotInheritable Class HardwareInfo
        ''' <summary>The computer type held in an installation code (0-5).</summary>
        Public Enum Platforms
            Unknown = 0
            Windows32 = 1
            Windows64 = 2
            Linux32 = 3
            Linux64 = 4
            Other = 5
        End Enum
    End Class

    Public Module ControlUtils
        ''' <summary>Binds a combo to a table of ID (value) and Nome (text) columns.</summary>
        Public Sub SetDataSourceCombo(combo As ComboBox, tabella As DataTable)
            combo.DisplayMember = "Nome"
            combo.ValueMember = "ID"
            combo.DataSource = tabella
        End Sub
    End Module

    Public NotInheritable Class FileUtils
        Public Shared Function ReadFromFile(file As String) As String
            Return IO.File.ReadAllText(file)
        End Function

        ''' <param name="overwrite">False appends to the file.</param>
        Public Shared Sub WriteToFile(text As String, file As String, overwrite As Boolean)
            If overwrite Then IO.File.WriteAllText(file, text) Else IO.File.AppendAllText(file, text)
        End Sub
    End Class

End Namespace
