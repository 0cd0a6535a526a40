' Stand-in for the commercial ComponentOne grid (C1.Win.C1FlexGrid), which is not served here:
' columns, rows and styles of the grid, as thin views over the DataGridView underneath.
Namespace C1.Win.C1FlexGrid

    Public Class CellStyle
        Friend ReadOnly Style As DataGridViewCellStyle
        Private ReadOnly mOnBackColor As Action(Of Color)

        Friend Sub New(s As DataGridViewCellStyle, Optional onBackColor As Action(Of Color) = Nothing)
            Style = s
            mOnBackColor = onBackColor
        End Sub

        Public Property BackColor As Color
            Get
                Return Style.BackColor
            End Get
            Set(value As Color)
                Style.BackColor = value
                If mOnBackColor IsNot Nothing Then mOnBackColor(value)
            End Set
        End Property
    End Class

    ''' <summary>Styles by name (case-insensitive): "Normal", "EmptyArea" and those added.</summary>
    Public Class CellStyleCollection
        Friend ReadOnly Stili As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(g As C1FlexGrid)
            Stili("Normal") = New CellStyle(g.DefaultCellStyle)
            Stili("EmptyArea") = New CellStyle(New DataGridViewCellStyle With {.BackColor = g.BackgroundColor}, Sub(c) g.BackgroundColor = c)
        End Sub

        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                Dim s As CellStyle = Nothing
                Stili.TryGetValue(name, s)
                Return s
            End Get
        End Property

        Public ReadOnly Property EmptyArea As CellStyle
            Get
                Return Stili("EmptyArea")
            End Get
        End Property

        Public Function Add(name As String, basedOn As CellStyle) As CellStyle
            Dim s As New CellStyle(New DataGridViewCellStyle(basedOn.Style))
            Stili(name) = s
            Return s
        End Function
    End Class

    Public Class Column
        Friend C As DataGridViewColumn
        Private ReadOnly mGrid As C1FlexGrid
        Private mAllowEditing As Boolean = True

        Friend Sub New(g As C1FlexGrid, dgvc As DataGridViewColumn)
            mGrid = g
            C = dgvc
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return C.Name
            End Get
        End Property

        Public Property Caption As String
            Get
                Return C.HeaderText
            End Get
            Set(value As String)
                C.HeaderText = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return C.Width
            End Get
            Set(value As Integer)
                C.Width = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return C.Visible
            End Get
            Set(value As Boolean)
                C.Visible = value
            End Set
        End Property

        Public Property AllowEditing As Boolean
            Get
                Return mAllowEditing
            End Get
            Set(value As Boolean)
                mAllowEditing = value
                mGrid.AggiornaReadOnly()
            End Set
        End Property

        Public ReadOnly Property Style As CellStyle
            Get
                Return New CellStyle(C.DefaultCellStyle)
            End Get
        End Property

        ''' <summary>Cell value -> image shown in the cell.</summary>
        Public Property ImageMap As IDictionary
        Public Property ImageAndText As Boolean = True
        Public Property ImageAlign As ImageAlignEnum

        ''' <summary>A column with no DataField holds its own values (Get/SetUnboundValue).</summary>
        Friend ReadOnly Property IsUnbound As Boolean
            Get
                Return String.IsNullOrEmpty(C.DataPropertyName)
            End Get
        End Property
    End Class

    ''' <summary>Cols(0) is the first data column (there is no fixed column).</summary>
    Public Class ColumnCollection
        Friend ReadOnly Lista As New List(Of Column)

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return Lista(index)
            End Get
        End Property

        ''' <summary>By column name, case-insensitive; Nothing when there is none.</summary>
        Default Public ReadOnly Property Item(name As String) As Column
            Get
                Return Lista.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' <summary>Grid row r: 0 is the header, r >= 1 is the DataGridView row r - 1 (list item r - 1).</summary>
    Public Class Row
        Private ReadOnly mGrid As C1FlexGrid
        Private ReadOnly mIndex As Integer

        Friend Sub New(g As C1FlexGrid, index As Integer)
            mGrid = g
            mIndex = index
        End Sub

        Private ReadOnly Property R As DataGridViewRow
            Get
                Return mGrid.DgvRows(mIndex - 1)
            End Get
        End Property

        ''' <summary>The bound item (Nothing for the header row).</summary>
        Public ReadOnly Property DataSource As Object
            Get
                Return If(mIndex < 1, Nothing, R.DataBoundItem)
            End Get
        End Property

        Public Property Selected As Boolean
            Get
                Return mIndex >= 1 AndAlso R.Selected
            End Get
            Set(value As Boolean)
                If mIndex >= 1 Then R.Selected = value
            End Set
        End Property

        Public Property HeightDisplay As Integer
            Get
                Return If(mIndex < 1, mGrid.ColumnHeadersHeight, R.Height)
            End Get
            Set(value As Integer)
                If mIndex < 1 Then mGrid.ColumnHeadersHeight = value Else R.Height = value
            End Set
        End Property

        Public WriteOnly Property Style As CellStyle
            Set(value As CellStyle)
                If mIndex >= 1 Then mGrid.StiliRighe(mGrid.Chiave(mIndex)) = value
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly mGrid As C1FlexGrid

        Friend Sub New(g As C1FlexGrid)
            mGrid = g
        End Sub

        ''' <summary>Header row + data rows. The rows come from the data source, so setting it does nothing.</summary>
        Public Property Count As Integer
            Get
                Return mGrid.DgvRows.Count + Fixed
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public ReadOnly Property Fixed As Integer
            Get
                ' Always 1 and read-only here, whereas in C1FlexGrid Rows.Fixed can be set to
                ' change the number of fixed rows. Count adds this single header row to the
                ' DataGridView row count.
                Return 1
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(mGrid, index)
            End Get
        End Property

        Public ReadOnly Property Selected As IEnumerable(Of Row)
            Get
                Return (From r As DataGridViewRow In mGrid.DgvRows Where r.Selected Select New Row(mGrid, r.Index + 1)).ToList()
            End Get
        End Property

        Public Property DefaultSize As Integer
            Get
                Return mGrid.RowTemplate.Height
            End Get
            Set(value As Integer)
                mGrid.RowTemplate.Height = value
            End Set
        End Property

        Public Property MinSize As Integer
            Get
                Return mGrid.RowTemplate.MinimumHeight
            End Get
            Set(value As Integer)
                mGrid.RowTemplate.MinimumHeight = value
            End Set
        End Property

        ''' <summary>
        ''' This value is only stored, and nothing in this stub reads it, so row heights are never
        ''' capped by it. In C1FlexGrid, Rows.MaxSize limits the height of the rows.
        ''' </summary>
        Public Property MaxSize As Integer
    End Class

End Namespace
