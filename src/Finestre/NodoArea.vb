' Tree node for one protocol area; Text and Name both hold the area string, so parents can find it
' by key.
Namespace Finestre
Friend Class NodoArea
    Inherits System.Windows.Forms.TreeNode

    Public Sub New(ByVal text As String)
        MyBase.Text = text
        MyBase.Name = text
    End Sub

    Public Sub UpdateName(ByVal text As String)
        MyBase.Text = text
        MyBase.Name = text
    End Sub

End Class
End Namespace
