Namespace Utility

    ''' <summary>
    ''' A date and time format: Index selects a row of UtilityConfig.Config.DateTimeFormats (-1 or out
    ''' of range = the first). Only Index is saved.
    ''' </summary>
    Public Class DateTimeFormats
        Public Property Index As Integer

        ''' <summary>Date and time with milliseconds.</summary>
        Public ReadOnly Property DateTimeMs As String
            Get
                Return formato("Nome")
            End Get
        End Property
        Public ReadOnly Property Time As String
            Get
                Return formato("Time")
            End Get
        End Property
        Public ReadOnly Property [Date] As String
            Get
                Return formato("Date")
            End Get
        End Property

        Private Function formato(colonna As String) As String
            Dim righe As DataRowCollection = UtilityConfig.Config.DateTimeFormats.Rows
            Return CStr(righe(If(Index >= 0 AndAlso Index < righe.Count, Index, 0))(colonna))
        End Function
    End Class

End Namespace
