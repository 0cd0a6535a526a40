Namespace Risorse

    ''' <summary>Working tables filled in code, e.g. the ID/Nome lists behind the combo boxes.</summary>
    Public Class TabDS
        Inherits DataSet

        Public Class ID_NomeDataTable
            Inherits DataTable
            Public Sub New()
                MyBase.New("ID_Nome")
                ' Columns.Add returns the new column, which becomes the primary key in the same
                ' line. As a result, each ID can appear only once in the list.
                PrimaryKey = New DataColumn() {Columns.Add("ID", GetType(Integer))}
                Columns.Add("Nome", GetType(String))
            End Sub
            Public Function FindByID(ByVal ID As Integer) As ID_NomeRow
                ' The result is Nothing when no row has that ID.
                Return CType(Rows.Find(ID), ID_NomeRow)
            End Function
            Public Function AddID_NomeRow(ByVal ID As Integer, ByVal Nome As String) As ID_NomeRow
                ' Rows.Add(ID, Nome) fills the columns in declaration order, ID then Nome. A
                ' repeated ID throws a ConstraintException. The cast works because
                ' NewRowFromBuilder creates ID_NomeRow objects.
                Return CType(Rows.Add(ID, Nome), ID_NomeRow)
            End Function
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New ID_NomeRow(builder)
            End Function
        End Class

        Public Class ID_NomeRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
        End Class

    End Class

End Namespace
