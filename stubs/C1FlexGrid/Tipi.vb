' Stand-in for the commercial ComponentOne grid (C1.Win.C1FlexGrid), which is not served here:
' the enums, event arguments and small objects the program uses, nothing more.
Namespace C1.Win.C1FlexGrid

    Public Enum AllowDraggingEnum
        None
    End Enum
    Public Enum AllowSortingEnum
        SingleColumn
        None
    End Enum
    Public Enum DrawModeEnum
        Normal
        OwnerDraw
    End Enum
    Public Enum DropModeEnum
        Manual
    End Enum
    Public Enum FocusRectEnum
        Solid
    End Enum
    Public Enum ImageAlignEnum
        LeftCenter
        CenterCenter
    End Enum
    Public Enum KeyActionEnum
        None
        MoveAcrossOut
    End Enum
    Public Enum SelectionModeEnum
        RowRange
        ListBox
    End Enum
    Public Enum TreeStyleFlags
        Lines
    End Enum
    Public Enum VisualStyle
        Office2010Blue
    End Enum
    Public Enum SortFlags
        None
        Ascending
        Descending
    End Enum
    Public Enum HitTestTypeEnum
        None
        ColumnHeader
        Cell
    End Enum

    Public Class GridTree
        Public Property Style As TreeStyleFlags
    End Class

    ''' <summary>Rows TopRow..BottomRow (grid indexes; row 0 is the header).</summary>
    Public Class CellRange
        Public ReadOnly Property TopRow As Integer
        Public ReadOnly Property BottomRow As Integer
        Public Sub New(top As Integer, bottom As Integer)
            TopRow = top
            BottomRow = bottom
        End Sub
        ''' <summary>
        ''' Row 0 counts as invalid here, so a range on the header row fails ContainsRow. In
        ''' C1FlexGrid, where CellRange is a structure that also holds columns, fixed rows are valid
        ''' indexes.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return TopRow >= 1 AndAlso BottomRow >= TopRow
            End Get
        End Property
        Public Function ContainsRow(row As Integer) As Boolean
            Return IsValid AndAlso row >= TopRow AndAlso row <= BottomRow
        End Function
    End Class

    Public Class HitTestInfo
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property Type As HitTestTypeEnum
        Public Sub New(r As Integer, c As Integer, t As HitTestTypeEnum)
            Row = r
            Column = c
            Type = t
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Col As Integer
        Public Sub New(c As Integer)
            Col = c
        End Sub
    End Class

    Public Class BeforeMouseDownEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As MouseButtons
        Public ReadOnly Property X As Integer
        Public ReadOnly Property Y As Integer
        Public Property Cancel As Boolean
        Public Sub New(e As MouseEventArgs)
            Button = e.Button
            X = e.X
            Y = e.Y
        End Sub
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Order As SortFlags
        Public Property Cancel As Boolean
        Public Sub New(c As Integer, o As SortFlags)
            Col = c
            Order = o
        End Sub
    End Class

    Public Class UnboundValueEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public Property Value As Object
        Public Sub New(r As Integer, c As Integer, v As Object)
            Row = r
            Col = c
            Value = v
        End Sub
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs
        Private mText As String
        Friend TextSet As Boolean
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public Sub New(r As Integer, c As Integer, t As String)
            Row = r
            Col = c
            mText = t
        End Sub
        ''' <summary>Setting it replaces the text the cell shows.</summary>
        Public Property Text As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = value
                TextSet = True
            End Set
        End Property
    End Class

    Public Class RangeEventArgs
        Inherits EventArgs
        Public ReadOnly Property OldRange As CellRange
        Public ReadOnly Property NewRange As CellRange
        Public Sub New(o As CellRange, n As CellRange)
            OldRange = o
            NewRange = n
        End Sub
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    ''' <summary>Same values as System.Windows.Forms.BorderStyle.</summary>
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
    End Enum
End Namespace
