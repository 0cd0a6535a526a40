' Window for linking variables dropped from the ctlS7 tree to variables in the ctlDatabase tree of
' the current project. The constructor keeps the application and its project, Load fills both
' trees from that project, and a drop of a Variabile list onto ctlDatabase creates one Mapping per
' pair and flags the application as modified. Setting captures and restores the window bounds, the
' splitter positions and the grid column widths.
Imports Landador.Controlli
Imports Landador.Mapping
Imports Landador.Utility
Imports Landador.Driver
Imports Landador.Controlli.Drawing

Namespace Finestre
Friend Class frmDatabaseMapping

    Private mInitOK As Boolean
    Private mProject As Driver.Project
    Private mLandadorApplication As LandadorApplication
    Private mModificato As Boolean
    Private mIsOK As Boolean
    Private mEP As New ErrorProvider() 'Non deve essere una variabile di modulo perché altrimenti vengono conservati tutti i clones fra i threads

    Public Sub New(ByVal ma As LandadorApplication)
        MyBase.New()
        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        Me.mLandadorApplication = ma
        Me.mProject = ma.Progetto
        ' Set only once InitializeComponent has completed.
        mInitOK = True
    End Sub

    ''' <summary>
    ''' The getter builds a fresh snapshot on every read, and the setter applies a saved one; a
    ''' Nothing value leaves the layout untouched.
    ''' </summary>
    Public Property Setting() As MappingSetting
        Get
            Dim ms As New MappingSetting()
            ms.Left = Left
            ms.Top = Top
            ms.Width = Width
            ms.Height = Height
            ms.State = WindowState
            ms.SplitPosizion = VSplitter.SplitPosition
            ms.LeftSplitPosizion = ctlDatabase.SplitPosition
            ms.RightSplitPosizion = ctlS7.SplitPosizion
            ms.LeftGrdColumnsWidth.Clear()
            ms.LeftGrdColumnsWidth.AddRange(ctlDatabase.GrdColumnsWidth)
            ms.RightGrdColumnsWidth.Clear()
            ms.RightGrdColumnsWidth.AddRange(ctlS7.GrdColumnsWidth)
            Return ms
        End Get
        Set(ByVal value As MappingSetting)
            If value IsNot Nothing Then
                With value
                    SetBounds(.Left, .Top, .Width, .Height)
                    ' A saved minimized state reopens as Normal, and the passed-in object's State
                    ' is changed too.
                    If .State = FormWindowState.Minimized Then .State = FormWindowState.Normal
                    WindowState = .State
                    VSplitter.SplitPosition = .SplitPosizion
                    ' Zero or negative saved positions are skipped so each child control keeps its
                    ' current split, while VSplitter is always assigned.
                    If .LeftSplitPosizion > 0 Then ctlDatabase.SplitPosition = .LeftSplitPosizion
                    If .RightSplitPosizion > 0 Then ctlS7.SplitPosizion = .RightSplitPosizion
                    ctlDatabase.GrdColumnsWidth = .LeftGrdColumnsWidth
                    ctlS7.GrdColumnsWidth = .RightGrdColumnsWidth
                End With
            End If
        End Set
    End Property

    Private Sub rendering()
        ' Owner must be set before Load runs. The form only follows the owner's color when that
        ' color differs from SystemColors.Control, and its splitter gets a darker shade.
        Dim baseColor As Color = Owner.BackColor
        If (baseColor <> SystemColors.Control) Then
            Dim alternateColor As Color = baseColor
            Dim c As Color = Colors.DarkColor(alternateColor, 15)
            Dim lineColor As Color = Colors.DarkColor(alternateColor, 30)
            VSplitter.BackColor = lineColor
            BackColor = alternateColor
        End If
    End Sub

    Private Sub form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = Landador.AssemblyVersion.Icon
        rendering()
        ctlDatabase.UpdateTV(mProject.DatabaseProject, mProject.DatabaseMappings)
        ctlS7.UpdateTV(mProject.Connessioni)
    End Sub

    Private Sub ctlDatabase_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ctlDatabase.DragDrop
        ' GetData returns Nothing unless the dragged data is a List(Of Variabile), so other drops
        ' are ignored.
        Dim ob As Object = e.Data.GetData(GetType(List(Of Variabile)))
        If ob IsNot Nothing Then
            Dim vars As List(Of Variabile) = CType(ob, List(Of Variabile))
            dragDropVar(vars)
        End If
    End Sub

    Private Sub ctlDatabase_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlDatabase.TextChanged
        mLandadorApplication.Modificato = True
    End Sub

    Private Sub dragDropVar(ByVal variabili As List(Of Variabile))
        ' Nothing happens unless ctlDatabase reports a valid starting row, and EliminaVariabili
        ' runs with the dropped count before any pairing.
        If ctlDatabase.IsStartingRowOK Then
            ctlDatabase.EliminaVariabili(variabili.Count)
            Dim i As Integer = 0
            For Each v As Landador.Driver.Variabile In variabili
                ' The i-th dropped variable pairs with the i-th database variable from
                ' ctlDatabase. With five dropped and only three available, the loop exits at i = 3
                ' after creating three mappings.
                Dim vb As Database.Driver.Variabile = ctlDatabase.GetVar(i)
                If vb Is Nothing Then Exit For
                Dim m As New Mapping.Mapping(New S7Map(v), New DatabaseMap(vb))
                mProject.DatabaseMappings.Add(m)
                ' Each mapping is also indexed by its database variable.
                mProject.DatabaseProject.DictionaryVars.Add(vb, m)
                i += 1
            Next
            ' The grid is refreshed once, after all pairs are added.
            ctlDatabase.UpdateGrid()
            mLandadorApplication.Modificato = True
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The form's Tag text is the help topic key, so Tag must be set.
        mLandadorApplication.HTMLHelp.VisualizzaTopic(Me.Tag.ToString(), Nothing)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatabase.Click
        ' Closes the window, the same as btnClose.
        Close()
    End Sub

End Class
End Namespace
