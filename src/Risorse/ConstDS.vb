Namespace Risorse

    ''' <summary>Constant tables read from Res.Constant (Constant.xml).</summary>
    Public Class ConstDS
        Inherits DataSet

        ''' <summary>
        ''' Created once and added to Tables in the constructor; the properties return these same
        ''' instances.
        ''' </summary>
        Private ReadOnly tableBaudrate As New BaudrateDataTable
        Private ReadOnly tableVarDataType As New VarDataTypeDataTable

        Public Sub New()
            DataSetName = "ConstDS"
            ' DataSetName and the table names "Baudrate" and "VarDataType" are the element names
            ' matched when the data set is read from XML.
            Tables.AddRange(New DataTable() {tableBaudrate, tableVarDataType})
        End Sub

        Public ReadOnly Property Baudrate As BaudrateDataTable
            Get
                Return tableBaudrate
            End Get
        End Property
        Public ReadOnly Property VarDataType As VarDataTypeDataTable
            Get
                Return tableVarDataType
            End Get
        End Property

        ''' <summary>
        ''' The columns come from ConstLocDS.ID_NomeTable; only the table name is set here.
        ''' </summary>
        Public Class BaudrateDataTable
            Inherits ConstLocDS.ID_NomeTable
            Public Sub New()
                MyBase.New("Baudrate")
            End Sub
        End Class

        ''' <summary>Descriptions of the data types; ID is a ProtocolDataType value.</summary>
        Public Class VarDataTypeDataTable
            Inherits DataTable
            Public Sub New()
                MyBase.New("VarDataType")
                ' ID is the primary key, which Rows.Find in FindByID needs; an ID with no row
                ' gives Nothing.
                PrimaryKey = New DataColumn() {DefinitionDS.AddColumn(Me, "ID", GetType(Integer))}
                DefinitionDS.AddColumn(Me, "Desc", GetType(String))
            End Sub
            Public Function FindByID(ByVal ID As Integer) As VarDataTypeRow
                Return CType(Rows.Find(ID), VarDataTypeRow)
            End Function
            ''' <summary>
            ''' Every row this table creates is a VarDataTypeRow, so the cast in FindByID always
            ''' holds.
            ''' </summary>
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New VarDataTypeRow(builder)
            End Function
        End Class

        Public Class VarDataTypeRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public ReadOnly Property Desc As String
                Get
                    ' Desc must not be DBNull: CStr of DBNull.Value raises InvalidCastException.
                    Return CStr(Me("Desc"))
                End Get
            End Property
        End Class

    End Class

End Namespace
