Imports System.ComponentModel

Namespace Controlli

    ''' <summary>
    ''' The image list the windows share, with an image key per menu/tool strip item. The icons
    ''' are not part of the project: every key gets a blank placeholder, the connection states
    ''' (Driver.StatoEnum names) from the start and any other key when it is first asked for.
    ''' </summary>
    Public Class IconImageList
        Inherits Component
        Implements IExtenderProvider

        Private ReadOnly mChiavi As New Dictionary(Of ToolStripItem, String)

        Public ReadOnly Property ImageList As New ImageList With {.ColorDepth = ColorDepth.Depth32Bit, .ImageSize = New Size(16, 16)}

        Public Sub New()
            For Each k As String In [Enum].GetNames(GetType(Driver.StatoEnum))
                immagine(k)
            Next
        End Sub

        Private Function immagine(key As String) As Image
            If Not ImageList.Images.ContainsKey(key) Then ImageList.Images.Add(key, New Bitmap(16, 16))
            Return ImageList.Images(key)
        End Function

        ''' <summary>True gives the control (tree, strip, tab control, button) the shared list.</summary>
        Public Sub SetImageList(ctl As Object, value As Boolean)
            If value Then ctl.ImageList = ImageList
        End Sub

        Public Sub SetImageKeyTSI(item As ToolStripItem, key As String)
            mChiavi(item) = key
            If Not String.IsNullOrEmpty(key) Then item.Image = immagine(key)
        End Sub

        Public Function GetImageKeyTSI(item As ToolStripItem) As String
            Dim k As String = Nothing
            mChiavi.TryGetValue(item, k)
            Return k
        End Function

        Public Function CanExtend(extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
            Return TypeOf extendee Is Control OrElse TypeOf extendee Is ToolStripItem
        End Function

    End Class

End Namespace
