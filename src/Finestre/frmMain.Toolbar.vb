' Saves and restores the main window's layout, lists the selected variable rows, and tests tree
' node types. It also sends toolbar clicks to the matching menu handlers, opens the connection and
' variable dialogs, and builds a file-dialog filter. The Impostazioni getter saves the window
' state, stored normal bounds, splitter position and column widths of the log, variables and
' connections grids, and the setter puts them back. Toolbar handling calls the menu click handlers
' directly, passing Nothing for sender and e.
Imports System.ComponentModel
Imports System.ServiceProcess
Imports Landador.Finestre
Imports Landador.Driver
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Windows.Forms.Design
Imports Landador.Comunicazione
Imports Landador.Utility

Namespace Finestre
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Proprietà"

    Private WithEvents mTimerChiusura As System.Windows.Forms.Timer

    Public Property Impostazioni() As ImpostazioniFinestra
        Get
            ' Each read builds a new settings object, so changing the returned value does not
            ' change the form until it is assigned back.
            Dim impF As New ImpostazioniFinestra
            With impF
                .WindowState = Me.WindowState
                ' Position and size come from the stored mNormalLeft/mNormalTop/mNormalWidth/mNormalHeight
                ' fields, not from the form's current bounds.
                .Left = mNormalLeft
                .Top = mNormalTop
                .Width = mNormalWidth
                .Height = mNormalHeight

                .PosSplitter = Splitter.SplitPosition


                ' Clearing first means the list holds only the current widths, whatever the new
                ' object starts with.
                .LogColumnsWidths.Clear()
                .LogColumnsWidths.AddRange(mLandadorApplication.Logger.LogControl.ColumnsWidth)

                .VarColumnsWidths.Clear()
                ' Widths are stored in column order from index 0, so the setter can match them
                ' back by index.
                For I As Integer = 0 To grdVariabili.Cols.Count - 1
                    .VarColumnsWidths.Add(grdVariabili.Cols(I).Width)
                Next

                .ConnColumnsWidths.Clear()
                For I As Integer = 0 To grdConnessioni.Cols.Count - 1
                    .ConnColumnsWidths.Add(grdConnessioni.Cols(I).Width)
                Next

            End With
            Return impF
        End Get
        Set(value As ImpostazioniFinestra)

            With value
                Me.WindowState = .WindowState

                Me.SetBounds(.Left, .Top, .Width, .Height)

                Splitter.SplitPosition = .PosSplitter


                ' The log widths go back as the whole list, while the two grids are restored
                ' column by column below.
                mLandadorApplication.Logger.LogControl.ColumnsWidth = .LogColumnsWidths

                ' Math.Min applies only the indices present on both sides. With 5 columns and 3
                ' saved widths, columns 0 to 2 are set and 3 and 4 keep their widths. An empty
                ' list gives a loop from 0 to -1, which does nothing.
                For i As Integer = 0 To Math.Min(grdVariabili.Cols.Count, .VarColumnsWidths.Count) - 1
                    grdVariabili.Cols(i).Width = .VarColumnsWidths(i)
                Next

                For i As Integer = 0 To Math.Min(grdConnessioni.Cols.Count, .ConnColumnsWidths.Count) - 1
                    grdConnessioni.Cols(i).Width = .ConnColumnsWidths(i)
                Next
            End With
        End Set
    End Property
    Public ReadOnly Property SelectedVars As List(Of Variabile)
        Get
            ' Assigning to the property name uses it as the implicit return variable, so the list
            ' built here is what the getter returns.
            SelectedVars = New List(Of Variabile)
            With grdVariabili
                ' Row 0 is skipped, and a row counts as selected only when its cell in column 0 is
                ' selected.
                For I As Integer = 1 To .Rows.Count - 1
                    If grdVariabili.IsCellSelected(I, 0) Then
                        SelectedVars.Add(getVariableFromRow(I))
                    End If
                Next
            End With
        End Get
    End Property
#End Region

    Public Function IsNodoConnessione(ByVal n As TreeNode) As Boolean
        ' This is an exact type comparison, so an instance of a class derived from NodoConnessione
        ' returns False, unlike a TypeOf test.
        Return Not n Is Nothing AndAlso n.GetType Is GetType(NodoConnessione)
    End Function
    Public Function IsNodoArea(ByVal n As TreeNode) As Boolean
        Return Not n Is Nothing AndAlso n.GetType Is GetType(NodoArea)
    End Function

    Private Sub msAiutoAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAiutoAbout.Click
        ShowAbout(0)
    End Sub

    ''' <summary>
    ''' ClickedItem is a single item, so at most one branch runs. Items not listed here do nothing.
    ''' </summary>
    Private Sub ts_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ts.ItemClicked
        If e.ClickedItem Is tsNuovo Then
            msFileNuovo_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsApri Then
            msFileApri_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsSalva Then
            msFileSalva_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsConnessione Then
            msAddConnessione_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsVariabile Then
            msAddVariabile_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsTaglia Then
            msEditTaglia_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsCopia Then
            msEditCopia_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsIncolla Then
            msEditIncolla_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsElimina Then
            msEditElimina_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsProperty Then
            msEditProprietà_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsStart Then
            msStart_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsStop Then
            msStop_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsEsci Then
            msFileEsci_Click(Nothing, Nothing)
        End If

        If e.ClickedItem Is tsHelp Then
            msAiutoGuida_Click(Nothing, Nothing)
        End If

    End Sub
    Private Sub msAddConnessione_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddConnessione.Click
        Dim frm As New frmConnessioni(mLandadorApplication)
        frm.ShowDialog(Me)
        ' Forms shown with ShowDialog are not disposed when they close, so the dialog is released
        ' here once it returns.
        frm.Dispose()
    End Sub

    Private Sub msAddVariabile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddVariabile.Click
        ' The dialog needs a connection node taken from the tree selection, so with nothing
        ' selected the user gets an error and no dialog opens.
        If TV.SelectedNode Is Nothing Then
            MsgBox(Risorse.TestiCommon.mnuAddDispositivo_Click, MsgBoxStyle.Critical)
            Exit Sub
        End If
        Dim nodoConnessione = getSelectedNodeConnessione()
        ' Passing Nothing as the variable opens the dialog for a new variable.
        showFrmVariabili(nodoConnessione, Nothing)
    End Sub
    Private Sub showFrmVariabili(nodoConnessione As NodoConnessione, var As Variabile)
        ' Connections of the S7200 type get their own variable dialog, and all other connections
        ' use frmVariabili.
        If nodoConnessione.Connessione.IsS7200Type Then
            Dim frm200 As New frmVariabili200(mLandadorApplication, nodoConnessione, var)
            frm200.ShowDialog(Me)
        Else
            Dim frm As New frmVariabili(mLandadorApplication, nodoConnessione, var)
            frm.ShowDialog(Me)
        End If
    End Sub

    Private Function getExtensionFilter() As String
        ' Splitting on ';' allows several extensions. Here it gives one entry, ".mosX", which
        ' produces "File mosX (*.mosX)|*.mosX|". Substring(1) drops the leading dot in the
        ' description.
        Dim multipleExt() As String = ".mosX".Split(New Char() {";"c})
        Dim ExtFilter As String = String.Empty
        Dim iExt As Integer
        For iExt = 0 To multipleExt.Length - 1
            ExtFilter = ExtFilter & "File " & multipleExt(iExt).Substring(1) & " (*" & multipleExt(iExt) & ")|*" & multipleExt(iExt) & "|"
        Next
        ' This removes the trailing '|' added after the last extension, giving the final filter.
        ExtFilter = ExtFilter.Substring(0, ExtFilter.Length - 1)
        Return ExtFilter
    End Function

End Class
End Namespace
