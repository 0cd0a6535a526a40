' Keeps a project's connections in a list and ties list membership to each connection's state.
' Adding or inserting sets Parent and calls AddTags, while removal strips variables and tags
' before clearing Parent.
Imports Landador.Utility

Namespace Driver
Public Class Connessioni
    Inherits List(Of Connessione)

    Private ReadOnly mProject As Project

    Public Sub New(project As Project)
        mProject = project
    End Sub

    Overloads Sub Add(item As Connessione)
        MyBase.Add(item)
        item.Parent = Me
        item.AddTags()
    End Sub

    Overloads Sub Insert(index As Integer, item As Connessione)
        MyBase.Insert(index, item)
        item.Parent = Me
        item.AddTags()
    End Sub

    Overloads Sub Remove(item As Connessione)
        If Me.Contains(item) Then
            ' Variables are removed from the end backwards, so the indices still to be visited
            ' stay valid. An item not in the list is ignored.
            For c = item.Variabili.Count - 1 To 0 Step -1
                item.Variabili.Remove(item.Variabili(c))
            Next
            item.RemoveTags()
            MyBase.Remove(item)
            item.Parent = Nothing
        End If
    End Sub

    Public Sub RemoveAll()
        ' Goes backwards through the custom Remove, so every connection gets the full teardown.
        For c = Me.Count - 1 To 0 Step -1
            Me.Remove(Me(c))
        Next
    End Sub

    Public ReadOnly Property Project() As Project
        Get
            Return mProject
        End Get
    End Property

End Class
End Namespace
