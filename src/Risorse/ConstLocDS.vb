Namespace Risorse

    ''' <summary>
    ''' Localized constant tables read from Res.ConstantLoc (ConstantLoc.xml). Each table is an
    ''' ID/Nome list; Configuration exposes them.
    ''' </summary>
    Public Class ConstLocDS
        Inherits DataSet

        ''' <summary>
        ''' The five tables are created once per data set and returned by the read-only properties
        ''' below, so every caller works on these same instances.
        ''' </summary>
        Private ReadOnly tableParity As New ParityDataTable
        Private ReadOnly tableViews As New ViewsDataTable
        Private ReadOnly tableTipoConnessione As New TipoConnessioneDataTable
        Private ReadOnly tableIntervals As New IntervalsDataTable
        Private ReadOnly tableSimulationType As New SimulationTypeDataTable

        Public Sub New()
            DataSetName = "ConstLocDS"
            ' Adding the tables gives each one a place in the data set under its own name. That
            ' name is the string each subclass passes to ID_NomeTable, so XML row elements with
            ' that name load into the matching table.
            Tables.AddRange(New DataTable() {tableParity, tableViews, tableTipoConnessione, tableIntervals, tableSimulationType})
        End Sub

        Public ReadOnly Property Parity As ParityDataTable
            Get
                Return tableParity
            End Get
        End Property
        Public ReadOnly Property Views As ViewsDataTable
            Get
                Return tableViews
            End Get
        End Property
        Public ReadOnly Property TipoConnessione As TipoConnessioneDataTable
            Get
                Return tableTipoConnessione
            End Get
        End Property
        Public ReadOnly Property Intervals As IntervalsDataTable
            Get
                Return tableIntervals
            End Get
        End Property
        Public ReadOnly Property SimulationType As SimulationTypeDataTable
            Get
                Return tableSimulationType
            End Get
        End Property

        ''' <summary>An ID (primary key) / Nome table named after its class.</summary>
        Public MustInherit Class ID_NomeTable
            Inherits DataTable
            ''' <summary>
            ''' The constructor is Protected, so tables are only made through the subclasses below.
            ''' Each subclass supplies the table name; the ID and Nome columns are built the same
            ''' way for all of them.
            ''' </summary>
            Protected Sub New(ByVal name As String)
                MyBase.New(name)
                ' AddColumn maps ID to an XML attribute and returns the new column, so the column
                ' becomes the primary key in the same step. A second row with an ID already
                ' present breaks the key constraint.
                PrimaryKey = New DataColumn() {DefinitionDS.AddColumn(Me, "ID", GetType(Integer))}
                ' Nome is also read from an attribute. It is not part of the key, so two rows may
                ' share a name.
                DefinitionDS.AddColumn(Me, "Nome", GetType(String))
            End Sub
        End Class

        Public Class ParityDataTable
            Inherits ID_NomeTable
            Public Sub New()
                MyBase.New("Parity")
            End Sub
        End Class
        Public Class ViewsDataTable
            Inherits ID_NomeTable
            Public Sub New()
                MyBase.New("Views")
            End Sub
        End Class
        Public Class TipoConnessioneDataTable
            Inherits ID_NomeTable
            Public Sub New()
                MyBase.New("TipoConnessione")
            End Sub
        End Class
        Public Class IntervalsDataTable
            Inherits ID_NomeTable
            Public Sub New()
                MyBase.New("Intervals")
            End Sub
        End Class
        Public Class SimulationTypeDataTable
            Inherits ID_NomeTable
            Public Sub New()
                MyBase.New("SimulationType")
            End Sub
        End Class

    End Class

End Namespace
