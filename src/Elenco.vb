''' <summary>
''' List that links each item to its owner when it is added (also while the project file is
''' read) and unlinks it when it is removed: the database module's lists and the Modbus slaves'
''' areas and variables.
''' </summary>
Public Class Elenco(Of T)
    Inherits System.Collections.ObjectModel.Collection(Of T)

    Private ReadOnly mLink As Action(Of T, Boolean)

    Friend Sub New(link As Action(Of T, Boolean))
        mLink = link
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As T)
        MyBase.InsertItem(index, item)
        mLink(item, True)
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        mLink(Me(index), False)
        MyBase.RemoveItem(index)
    End Sub
End Class
