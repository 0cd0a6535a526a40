Namespace Driver
    ''' <summary>
    ''' Variables of a connection. Add and Insert make the connection the variable's parent (the
    ''' XML load adds through here too); inside a project the OPC tag is registered at once, while
    ''' Connessioni.Add registers the tags of a connection that joins the project later.
    ''' </summary>
    Public Class Variabili
        Inherits List(Of Variabile)

        Private ReadOnly mConnessione As Connessione

        Public Sub New(ByVal connessione As Connessione)
            mConnessione = connessione
        End Sub

        Overloads Sub Add(ByVal item As Variabile)
            MyBase.Add(item)
            item.Parent = mConnessione
            If mConnessione.Parent IsNot Nothing Then LandadorApplicationOpc.AddTag(item, Quality.NotConnected)
        End Sub

        Overloads Sub Insert(ByVal index As Integer, ByVal item As Variabile)
            MyBase.Insert(index, item)
            item.Parent = mConnessione
            If mConnessione.Parent IsNot Nothing Then LandadorApplicationOpc.AddTag(item, Quality.NotConnected)
        End Sub

        Overloads Sub Remove(ByVal item As Variabile)
            If Me.Contains(item) Then
                If mConnessione.Parent IsNot Nothing Then LandadorApplicationOpc.RemoveTag(item, Quality.Good)
                ' The item keeps its parent: a grid still bound to an area list may paint it
                ' (NotazioneSiemens needs the parent's CPU type) before the list is rebuilt.
                MyBase.Remove(item)
            End If
        End Sub
    End Class
End Namespace
