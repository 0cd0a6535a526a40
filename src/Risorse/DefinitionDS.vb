Namespace Risorse

    ''' <summary>
    ''' The S7 definition tables: PLC types (CpuTypes), areas (ProtocolArea), data types
    ''' (ProtocolDataType) and TipoDati, which says which data type each PLC type offers in each
    ''' area, with its address range; plus the MainCodes/SubCodes error tables. The rows come from
    ''' Res.Definition (Definition.xml), where every column is an XML attribute.
    ''' </summary>
    Partial Public Class DefinitionDS

        ''' <summary>
        ''' The tables are created with the data set. Only the properties below expose them, so
        ''' callers read and fill these exact instances.
        ''' </summary>
        Private ReadOnly tableElencoTipoPLC As New ElencoTipoPLCDataTable
        Private ReadOnly tableElencoArea As New ElencoAreaDataTable
        Private ReadOnly tableElencoTipoDati As New ElencoTipoDatiDataTable
        Private ReadOnly tableTipoDati As New TipoDatiDataTable
        Private ReadOnly tableMainCodes As New MainCodesDataTable
        Private ReadOnly tableSubCodes As New SubCodesDataTable

        Public Sub New()
            DataSetName = "DefinitionDS"
            ' The tables must be added before the relations below, because a relation can only
            ' link columns of tables that already belong to this data set.
            Tables.AddRange(New DataTable() {tableElencoTipoPLC, tableElencoArea, tableElencoTipoDati, tableTipoDati, tableMainCodes, tableSubCodes})
            ' The relation names matter: TipoDatiRow looks its parents up through
            ' Table.ParentRelations by these strings, so renaming one here breaks ElencoAreaRow
            ' and ElencoTipoDatiRow. By default Relations.Add also adds a foreign-key constraint
            ' on the child column, which ties each TipoDati row to an existing parent ID.
            Relations.Add("ElencoTipoPLCTipoDati", tableElencoTipoPLC.IDColumn, tableTipoDati.IDTipoPLCColumn)
            Relations.Add("ElencoAreaTipoDati", tableElencoArea.IDColumn, tableTipoDati.IDAreaColumn)
            Relations.Add("ElencoTipoDatiTipoDati", tableElencoTipoDati.IDColumn, tableTipoDati.IDTipoDatiColumn)
            ' The parent and child column arrays must list the same columns in the same order,
            ' MainCode then Protocol. A SubCodes row belongs to the MainCodes row with equal
            ' MainCode and Protocol. The parent pair is already unique through MainCodes' primary
            ' key.
            Relations.Add("MainCodesSubCodes", New DataColumn() {tableMainCodes.MainCodeColumn, tableMainCodes.ProtocolColumn},
                          New DataColumn() {tableSubCodes.MainCodeColumn, tableSubCodes.ProtocolColumn})
        End Sub

        Public ReadOnly Property ElencoArea As ElencoAreaDataTable
            Get
                Return tableElencoArea
            End Get
        End Property
        Public ReadOnly Property ElencoTipoDati As ElencoTipoDatiDataTable
            Get
                Return tableElencoTipoDati
            End Get
        End Property
        Public ReadOnly Property TipoDati As TipoDatiDataTable
            Get
                Return tableTipoDati
            End Get
        End Property
        Public ReadOnly Property MainCodes As MainCodesDataTable
            Get
                Return tableMainCodes
            End Get
        End Property
        Public ReadOnly Property SubCodes As SubCodesDataTable
            Get
                Return tableSubCodes
            End Get
        End Property

        ''' <summary>Adds a column whose value is an XML attribute of the row element.</summary>
        Friend Shared Function AddColumn(ByVal t As DataTable, ByVal name As String, ByVal type As Type) As DataColumn
            ' Columns.Add throws if the table already has a column with this name. The column is
            ' returned so callers can keep it in a field or use it as a key.
            Dim c As DataColumn = t.Columns.Add(name, type)
            ' With Attribute mapping, WriteXml writes the value as an attribute of the row element
            ' and ReadXml reads it from there rather than from a child element.
            c.ColumnMapping = MappingType.Attribute
            Return c
        End Function

#Region " Tables "
        ''' <summary>PLC types; ID is a CpuTypes value.</summary>
        Public Class ElencoTipoPLCDataTable
            Inherits DataTable
            ''' <summary>
            ''' In Visual Basic, field initializers run right after the base constructor, before the
            ''' rest of Sub New. So the table already has its name when these columns are added, and
            ''' the columns exist when PrimaryKey is set.
            ''' </summary>
            Public ReadOnly IDColumn As DataColumn = AddColumn(Me, "ID", GetType(Integer))
            Public ReadOnly NomeColumn As DataColumn = AddColumn(Me, "Nome", GetType(String))
            Public Sub New()
                MyBase.New("ElencoTipoPLC")
                PrimaryKey = New DataColumn() {IDColumn}
            End Sub
            ''' <summary>
            ''' The override makes every row this table creates an ElencoTipoPLCRow. Casts to the
            ''' row type, such as the ones in GetParentRow callers, depend on it.
            ''' </summary>
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New ElencoTipoPLCRow(builder)
            End Function
        End Class

        ''' <summary>Areas; ID is a ProtocolArea value.</summary>
        Public Class ElencoAreaDataTable
            Inherits DataTable
            Public ReadOnly IDColumn As DataColumn = AddColumn(Me, "ID", GetType(Integer))
            Public ReadOnly NomeColumn As DataColumn = AddColumn(Me, "Nome", GetType(String))
            Public Sub New()
                MyBase.New("ElencoArea")
                PrimaryKey = New DataColumn() {IDColumn}
            End Sub
            ''' <summary>
            ''' Rows.Find searches the ID primary key. It returns Nothing when no row has that ID,
            ''' and CType passes Nothing through unchanged.
            ''' </summary>
            Public Function FindByID(ByVal ID As Integer) As ElencoAreaRow
                Return CType(Rows.Find(ID), ElencoAreaRow)
            End Function
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New ElencoAreaRow(builder)
            End Function
        End Class

        ''' <summary>
        ''' Data types; ID is a ProtocolDataType value, NumElem the bytes per element, TipoWin32 the
        ''' .NET type name of the value, NumBit the bits per element.
        ''' </summary>
        Public Class ElencoTipoDatiDataTable
            Inherits DataTable
            Public ReadOnly IDColumn As DataColumn = AddColumn(Me, "ID", GetType(Integer))
            Public ReadOnly NomeColumn As DataColumn = AddColumn(Me, "Nome", GetType(String))
            Public ReadOnly NumElemColumn As DataColumn = AddColumn(Me, "NumElem", GetType(Integer))
            Public ReadOnly TipoWin32Column As DataColumn = AddColumn(Me, "TipoWin32", GetType(String))
            Public ReadOnly NumBitColumn As DataColumn = AddColumn(Me, "NumBit", GetType(Integer))
            Public Sub New()
                MyBase.New("ElencoTipoDati")
                PrimaryKey = New DataColumn() {IDColumn}
            End Sub
            Public Function FindByID(ByVal ID As Integer) As ElencoTipoDatiRow
                Return CType(Rows.Find(ID), ElencoTipoDatiRow)
            End Function
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New ElencoTipoDatiRow(builder)
            End Function
        End Class

        ''' <summary>
        ''' One row per data type offered by a PLC type in an area. Bit is True for bit-addressed
        ''' types; MinAddress and MaxAddress bound the byte address (or the timer/counter number).
        ''' </summary>
        Public Class TipoDatiDataTable
            Inherits DataTable
            Public ReadOnly IDTipoDatiColumn As DataColumn = AddColumn(Me, "IDTipoDati", GetType(Integer))
            Public ReadOnly IDAreaColumn As DataColumn = AddColumn(Me, "IDArea", GetType(Integer))
            Public ReadOnly IDTipoPLCColumn As DataColumn = AddColumn(Me, "IDTipoPLC", GetType(Integer))
            Public ReadOnly BitColumn As DataColumn = AddColumn(Me, "Bit", GetType(Boolean))
            Public ReadOnly MinAddressColumn As DataColumn = AddColumn(Me, "MinAddress", GetType(Integer))
            Public ReadOnly MaxAddressColumn As DataColumn = AddColumn(Me, "MaxAddress", GetType(Integer))
            Public Sub New()
                MyBase.New("TipoDati")
                ' The key has three columns, so there is at most one row per combination of data
                ' type, area and PLC type. Any lookup must give the values in this same order.
                PrimaryKey = New DataColumn() {IDTipoDatiColumn, IDAreaColumn, IDTipoPLCColumn}
            End Sub
            Public Function FindByIDTipoDatiIDAreaIDTipoPLC(ByVal IDTipoDati As Integer, ByVal IDArea As Integer, ByVal IDTipoPLC As Integer) As TipoDatiRow
                ' The object array follows the key order: data type, area, PLC type. For example,
                ' Find({a, b, c}) compares a with IDTipoDati, b with IDArea and c with IDTipoPLC.
                ' The result is Nothing when no row matches.
                Return CType(Rows.Find(New Object() {IDTipoDati, IDArea, IDTipoPLC}), TipoDatiRow)
            End Function
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New TipoDatiRow(builder)
            End Function
            ' Select builds its result array of this type, so Configuration can cast it to TipoDatiRow().
            Protected Overrides Function GetRowType() As Type
                Return GetType(TipoDatiRow)
            End Function
        End Class

        Public Class MainCodesDataTable
            Inherits DataTable
            Public ReadOnly ProtocolColumn As DataColumn = AddColumn(Me, "Protocol", GetType(Integer))
            Public ReadOnly MainCodeColumn As DataColumn = AddColumn(Me, "MainCode", GetType(Integer))
            Public ReadOnly ErrorsColumn As DataColumn = AddColumn(Me, "Errors", GetType(String))
            Public Sub New()
                MyBase.New("MainCodes")
                ' This key lists MainCode before Protocol, while SubCodes below starts with
                ' Protocol. The two Find methods take their arguments in their own tables' orders,
                ' so check the order at each call.
                PrimaryKey = New DataColumn() {MainCodeColumn, ProtocolColumn}
            End Sub
            Public Function FindByMainCodeProtocol(ByVal MainCode As Integer, ByVal Protocol As Integer) As MainCodesRow
                Return CType(Rows.Find(New Object() {MainCode, Protocol}), MainCodesRow)
            End Function
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New MainCodesRow(builder)
            End Function
        End Class

        Public Class SubCodesDataTable
            Inherits DataTable
            Public ReadOnly ProtocolColumn As DataColumn = AddColumn(Me, "Protocol", GetType(Integer))
            Public ReadOnly MainCodeColumn As DataColumn = AddColumn(Me, "MainCode", GetType(Integer))
            Public ReadOnly SubCodeColumn As DataColumn = AddColumn(Me, "SubCode", GetType(Integer))
            Public ReadOnly ErrorsColumn As DataColumn = AddColumn(Me, "Errors", GetType(String))
            Public Sub New()
                MyBase.New("SubCodes")
                ' The sub-code key is Protocol, MainCode, SubCode. The same SubCode number may
                ' therefore appear under different main codes or protocols.
                PrimaryKey = New DataColumn() {ProtocolColumn, MainCodeColumn, SubCodeColumn}
            End Sub
            Public Function FindByProtocolMainCodeSubCode(ByVal Protocol As Integer, ByVal MainCode As Integer, ByVal SubCode As Integer) As SubCodesRow
                Return CType(Rows.Find(New Object() {Protocol, MainCode, SubCode}), SubCodesRow)
            End Function
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New SubCodesRow(builder)
            End Function
        End Class
#End Region

#Region " Rows "
        Public Class ElencoTipoPLCRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                ' The constructor is Friend, so rows are only built by the table through
                ' NewRowFromBuilder, never directly by callers.
                MyBase.New(rb)
            End Sub
        End Class

        Public Class ElencoAreaRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public ReadOnly Property Nome As String
                Get
                    ' CStr on a DBNull value throws, so this fails for a row whose XML has no Nome
                    ' attribute.
                    Return CStr(Me("Nome"))
                End Get
            End Property
        End Class

        Partial Public Class ElencoTipoDatiRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
                ' The owning table is kept so the properties below can index by DataColumn object
                ' instead of looking the column up by name on each read.
                Me.tableElencoTipoDati = CType(Me.Table, ElencoTipoDatiDataTable)
            End Sub
            Public ReadOnly Property Nome As String
                Get
                    Return CStr(Me(tableElencoTipoDati.NomeColumn))
                End Get
            End Property
            Public ReadOnly Property NumElem As Integer
                Get
                    ' CInt throws if NumElem was absent in the XML and the value is DBNull.
                    Return CInt(Me(tableElencoTipoDati.NumElemColumn))
                End Get
            End Property
            Public ReadOnly Property TipoWin32 As String
                Get
                    Return CStr(Me(tableElencoTipoDati.TipoWin32Column))
                End Get
            End Property
        End Class

        Public Class TipoDatiRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public ReadOnly Property IDTipoDati As Integer
                Get
                    ' The TipoDatiRow properties index by column name. The names must match the
                    ' strings given to AddColumn in TipoDatiDataTable.
                    Return CInt(Me("IDTipoDati"))
                End Get
            End Property
            Public ReadOnly Property IDArea As Integer
                Get
                    Return CInt(Me("IDArea"))
                End Get
            End Property
            Public ReadOnly Property Bit As Boolean
                Get
                    ' The column is typed Boolean, so the attribute text is converted when the row
                    ' loads. CBool then only unboxes the stored value.
                    Return CBool(Me("Bit"))
                End Get
            End Property
            Public ReadOnly Property MinAddress As Integer
                Get
                    Return CInt(Me("MinAddress"))
                End Get
            End Property
            Public ReadOnly Property MaxAddress As Integer
                Get
                    Return CInt(Me("MaxAddress"))
                End Get
            End Property
            Public ReadOnly Property ElencoAreaRow As ElencoAreaRow
                Get
                    ' This follows IDArea up to the ElencoArea row with the same ID. It returns
                    ' Nothing when there is no such row, and the relation name must match the one
                    ' set in the DefinitionDS constructor.
                    Return CType(GetParentRow(Table.ParentRelations("ElencoAreaTipoDati")), ElencoAreaRow)
                End Get
            End Property
            Public ReadOnly Property ElencoTipoDatiRow As ElencoTipoDatiRow
                Get
                    ' This gives the data type row, which holds the NumElem and TipoWin32 values
                    ' for this entry's IDTipoDati.
                    Return CType(GetParentRow(Table.ParentRelations("ElencoTipoDatiTipoDati")), ElencoTipoDatiRow)
                End Get
            End Property
        End Class
#End Region

    End Class

End Namespace
