Namespace S7Project.DataSet

    ''' <summary>
    ''' Variables read from an S7 source or project, one row a variable, as frmImportS7 shows and
    ''' imports them.
    ''' </summary>
    Public NotInheritable Class VariablesDS

        Public Class VariablesDataTable
            Inherits DataTable

            ''' <summary>
            ''' The column order matters: AddVariablesRow fills the row by position through
            ''' ItemArray, so inserting or moving a column shifts every value after it.
            ''' </summary>
            Public Sub New()
                MyBase.New("Variables")
                Columns.Add("NAME", GetType(String))
                Columns.Add("AREA", GetType(String))
                Columns.Add("BlockNumber", GetType(Integer))
                Columns.Add("ADDR", GetType(Integer))
                Columns.Add("BIT", GetType(Integer))
                Columns.Add("TYPE", GetType(String))
                Columns.Add("StringSize", GetType(Integer))
                ' This is a computed, read-only column. The text is the number when StringSize is
                ' above zero and empty otherwise: for example, 254 gives "254", while 0 or -1
                ' gives "".
                Columns.Add("StringSizeToString", GetType(String), "IIF(StringSize > 0, CONVERT(StringSize, 'System.String'), '')")
                Columns.Add("COMMENT", GetType(String))
            End Sub

            Public Function AddVariablesRow(name As String, area As String, blockNumber As Integer, addr As Integer, bit As Integer, type As String, stringSize As Integer, comment As String) As VariablesRow
                Dim r As VariablesRow = DirectCast(NewRow(), VariablesRow)
                ' The Nothing in position 7 lines up with StringSizeToString. ItemArray leaves a
                ' column untouched when its entry is Nothing, which avoids writing to the computed
                ' column. A Nothing comment likewise leaves COMMENT as DBNull.
                r.ItemArray = New Object() {name, area, blockNumber, addr, bit, type, stringSize, Nothing, comment}
                ' The table has no primary key, so rows with the same name or address are all
                ' kept.
                Rows.Add(r)
                Return r
            End Function

            Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
                Return New VariablesRow(builder)
            End Function

            Protected Overrides Function GetRowType() As Type
                ' This makes Select and similar calls build their result arrays as VariablesRow,
                ' so callers can cast those arrays.
                Return GetType(VariablesRow)
            End Function
        End Class

        Public Class VariablesRow
            Inherits DataRow

            Friend Sub New(rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub

            Public ReadOnly Property NAME As String
                Get
                    Return CStr(Me("NAME"))
                End Get
            End Property

            Public ReadOnly Property AREA As String
                Get
                    Return CStr(Me("AREA"))
                End Get
            End Property

            Public ReadOnly Property BlockNumber As Integer
                Get
                    Return CInt(Me("BlockNumber"))
                End Get
            End Property

            Public ReadOnly Property ADDR As Integer
                Get
                    Return CInt(Me("ADDR"))
                End Get
            End Property

            Public ReadOnly Property BIT As Integer
                Get
                    ' The Sources reader stores -1 here for every variable that is not a BOOL bit.
                    Return CInt(Me("BIT"))
                End Get
            End Property

            Public ReadOnly Property TYPE As String
                Get
                    Return CStr(Me("TYPE"))
                End Get
            End Property

            Public ReadOnly Property StringSize As Integer
                Get
                    ' CInt throws if StringSize is DBNull. Rows added through AddVariablesRow
                    ' always receive a value.
                    Return CInt(Me("StringSize"))
                End Get
            End Property

            Public ReadOnly Property COMMENT As String
                Get
                    ' Only COMMENT turns DBNull into an empty string; the other properties throw
                    ' on DBNull. This covers rows whose comment was passed as Nothing.
                    Return If(IsDBNull(Me("COMMENT")), String.Empty, CStr(Me("COMMENT")))
                End Get
            End Property
        End Class
    End Class

End Namespace
