Namespace UtilityConfig

    Public NotInheritable Class Config
        Private Shared mDateTimeFormats As DataTable

        ''' <summary>Builds the tables: DateTimeFormats has ID, Nome (date and time with ms), Date and Time.</summary>
        Public Shared Sub Load()
            Dim t As New DataTable("DateTimeFormats")
            t.Columns.Add("ID", GetType(Integer))
            t.Columns.Add("Nome")
            t.Columns.Add("Date")
            t.Columns.Add("Time")
            For Each d As String In {"dd/MM/yyyy", "MM/dd/yyyy", "yyyy-MM-dd"}
                t.Rows.Add(t.Rows.Count, d & " HH:mm:ss.fff", d, "HH:mm:ss")
            Next
            mDateTimeFormats = t
        End Sub

        ''' <summary>The formats a project can choose (a combo data source).</summary>
        Public Shared ReadOnly Property DateTimeFormats As DataTable
            Get
                If mDateTimeFormats Is Nothing Then Load()
                Return mDateTimeFormats
            End Get
        End Property
    End Class

End Namespace
