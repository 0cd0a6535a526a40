' Shows S7 variables from a data table in a grid and imports the chosen rows into a driver
' connection as Variabile objects. The constructor binds the table to the binding source behind
' the grid. On load, rows whose name already exists on the connection are coloured and the other
' rows are preselected. Each import button first sets the selection and then calls doImport, which
' converts each selected row, skips rows whose type cannot be mapped, and settles name clashes
' through the copy dialog before it adds or updates variables. The form closes after every import.
Imports C1.Win.C1FlexGrid
Imports Landador.Driver
Imports Landador.S7Project.DataSet

Namespace Finestre
Friend Class frmImportS7
    Private mLandadorApplication As LandadorApplication
    Private mVarTable As VariablesDS.VariablesDataTable
    ''' <summary>
    ''' The connection receives the imported variables and is also asked whether a name already
    ''' exists, both when rows are highlighted and during import.
    ''' </summary>
    Private mConn As Driver.Connessione

    ''' <summary>
    ''' The table passed in becomes the data source of bsVariables, so the grid rows map one to one
    ''' onto its rows.
    ''' </summary>
    Public Sub New(ByVal ma As LandadorApplication, varTable As VariablesDS.VariablesDataTable, conn As Driver.Connessione)

        ' Chiamata necessaria per la finestra di progettazione.
        InitializeComponent()

        mLandadorApplication = ma
        mVarTable = varTable
        mConn = conn

        bsVariables.DataSource = mVarTable
    End Sub

    ''' <summary>
    ''' Maps the AREA text by prefix. A value starting with "DB" is a data block; otherwise it is
    ''' compared with the names of the Merker, Output and Input enum members, in that order.
    ''' </summary>
    Private Function getS7AreaType(areaType As String) As ProtocolArea
        If areaType.StartsWith("DB") Then
            Return ProtocolArea.DataBlock
        ElseIf areaType.StartsWith(ProtocolArea.Merker.ToString) Then
            Return ProtocolArea.Merker
        ElseIf areaType.StartsWith(ProtocolArea.Output.ToString) Then
            Return ProtocolArea.Output
        ElseIf areaType.StartsWith(ProtocolArea.Input.ToString) Then
            Return ProtocolArea.Input
        End If

    End Function

    ''' <summary>
    ''' Converts every selected grid row into a Variabile and then adds it, overwrites an existing
    ''' one, or drops it, based on the clash answer.
    ''' </summary>
    Private Sub doImport()
        Dim v As Variabile
        Dim vr As VariablesDS.VariablesRow
        Dim s As String
        ' Starts as Cancel so that the first name clash always opens the dialog. A one-off answer
        ' keeps the prompt coming back on later clashes, while an ...All answer is reused without
        ' asking again.
        Dim result As frmMsgCopia.FormCopiaReturn = frmMsgCopia.FormCopiaReturn.Cancel


        ' Fixed header rows are excluded. The grid row index r is the number quoted in every log
        ' message.
        For r As Integer = fg.Rows.Fixed To fg.Rows.Count - 1
            If fg.Rows(r).Selected Then
                ' Each grid row is bound through a DataRowView, which is unwrapped to reach the
                ' typed VariablesRow.
                vr = DirectCast(CType(fg.Rows(r).DataSource, System.Data.DataRowView).Row, VariablesDS.VariablesRow)

                s = String.Empty


                '------------------------------------------
                'converto in variabili landador
                v = New Variabile()
                With v
                    .Name = vr.NAME
                    .Tipo = getS7AreaType(vr.AREA)
                    ' Only data-block variables keep a block number; every other area is stored
                    ' with 0.
                    If .Tipo = ProtocolArea.DataBlock Then
                        .DataBlock = vr.BlockNumber
                    Else
                        .DataBlock = 0
                    End If
                    .Indirizzo = vr.ADDR
                    .Bit = vr.BIT

                    '-----------------------------------------------
                    'tipo dati
                    '-----------------------------------------------
                    Dim st As String = "TYPE_" & vr.TYPE.Trim
                    ' The enum name is built as "TYPE_" plus the trimmed S7 type, with any array
                    ' suffix cut at the first bracket. For example, "INT[10]" becomes
                    ' "TYPE_INT[10]", the bracket is at index 8, and "TYPE_INT" is left.
                    Dim index As Integer = st.IndexOf("["c)
                    If index > 0 Then
                        st = st.Substring(0, index)
                    End If
                    Dim newDataType As ProtocolDataType
                    Try
                        ' Any name that is not a ProtocolDataType member throws here; the row is
                        ' then logged as incompatible and skipped without being added.
                        newDataType = CType([Enum].Parse(GetType(ProtocolDataType), st), ProtocolDataType)
                    Catch ex As Exception
                        mLandadorApplication.Logger.WriteError(String.Format(Risorse.TestiCommon.ImportRow, r) & Risorse.TestiComuni.TipoDato & Risorse.TestiCommon.ImportErrorNotCompatible & " - """ & v.Name & """", True)
                        Continue For
                    End Try

                    '--------------------------------------------------
                    'controllo se area bit e tipo dati in accordo
                    '--------------------------------------------------
                    If (v.Tipo = ProtocolArea.Input AndAlso v.Bit <> -1) OrElse (v.Tipo = ProtocolArea.Output AndAlso v.Bit <> -1) Then
                        ' Input and output entries that carry a bit number (Bit other than -1)
                        ' must map to one of the four bit types. Any other type is logged and the
                        ' row is skipped.
                        Select Case newDataType
                            Case ProtocolDataType.BIT_BIT, ProtocolDataType.BIT_BIT_OLD, ProtocolDataType.BIT_BIT_LM, ProtocolDataType.BIT_BIT_LM_OLD
                            Case Else
                                s = String.Format("{1}{0}" & Risorse.TestiCommon.ImportErrorNotCompatible, v.Name, v.TipoDati) & Risorse.TestiComuni.TipoDato
                                mLandadorApplication.Logger.WriteError(String.Format(Risorse.TestiCommon.ImportRow, r) & s & " - """ & v.Name & """", True)
                                Continue For
                        End Select
                    End If
                    .TipoDati = newDataType

                    '-----------------------------------------------
                    'dimensione
                    '-----------------------------------------------
                    If newDataType = ProtocolDataType.TYPE_STRING OrElse newDataType = ProtocolDataType.BIT_ARRAY OrElse newDataType = ProtocolDataType.BIT_ARRAY_LM OrElse newDataType = ProtocolDataType.BIT_ARRAY_LM_OLD _
                        OrElse newDataType = ProtocolDataType.TYPE_ARRAY_OF_DEFINED_STRUCT OrElse newDataType = ProtocolDataType.TYPE_ARRAY OrElse newDataType = ProtocolDataType.TYPE_DATE_AND_TIME OrElse newDataType = ProtocolDataType.TYPE_STRUCT _
                        OrElse st.StartsWith("TYPE_ARRAY_") Then
                        ' Only string, array, struct and date-and-time types take their length
                        ' from StringSize, including any type name starting with TYPE_ARRAY_; all
                        ' other types get 0.
                        .Length = vr.StringSize
                    Else
                        .Length = 0
                    End If
                    .Description = vr.COMMENT
                    ' Every imported variable gets a fixed refresh time of 1000 and is enabled,
                    ' whatever the source row says.
                    .RefreshTime = 1000

                    '-----------------------------------------------
                    'sempre abilitata
                    '-----------------------------------------------
                    .Attivo = True
                End With

                '------------------------------------------
                'esiste variabile
                '------------------------------------------
                If mConn.IsPresent(v.Name) Then
                    ' The dialog is shown again unless an earlier answer was one of the ...All
                    ' choices, which then applies to every later clash.
                    If result = frmMsgCopia.FormCopiaReturn.Cancel OrElse result = frmMsgCopia.FormCopiaReturn.Overwrite OrElse result = frmMsgCopia.FormCopiaReturn.Rename OrElse result = frmMsgCopia.FormCopiaReturn.Tralascia Then
                        result = frmMsgCopia.ShowFormCopia(v, True, Me)
                    End If

                    ' Cancel stops the whole loop, but rows already handled in this pass stay
                    ' imported.
                    If result = frmMsgCopia.FormCopiaReturn.Cancel Then
                        Exit For
                    ElseIf result = frmMsgCopia.FormCopiaReturn.Overwrite OrElse result = frmMsgCopia.FormCopiaReturn.OverwriteAll Then
                        ' Overwrite updates only the address, type, length and description fields;
                        ' RefreshTime and Attivo of the existing variable keep their values.
                        Dim vExist As Variabile = mConn.GetVariabile(v.Name)
                        With vExist
                            .Tipo = v.Tipo
                            .DataBlock = v.DataBlock
                            .Indirizzo = v.Indirizzo
                            .Bit = v.Bit
                            .TipoDati = v.TipoDati
                            .Length = v.Length
                            .Description = v.Description
                        End With
                        mLandadorApplication.Modificato = True
                        mLandadorApplication.Logger.WriteInfo(String.Format(Risorse.TestiCommon.ImportModify, r, v.Name), True)
                    End If

                    If result = frmMsgCopia.FormCopiaReturn.Rename OrElse result = frmMsgCopia.FormCopiaReturn.RenameAll Then
                        ' The clashing name is replaced by one the connection reports as unique
                        ' before the new variable is added.
                        v.Name = mConn.GetUniqueVarName(v.Name)
                        mConn.Variabili.Add(v)
                        mLandadorApplication.Modificato = True
                        mLandadorApplication.Logger.WriteInfo(String.Format(Risorse.TestiCommon.ImportAdd, r, v.Name), True)
                    End If

                    ' A skip answer, single or All, leaves the connection unchanged for this row.
                    If result = frmMsgCopia.FormCopiaReturn.Tralascia Then
                    ElseIf result = frmMsgCopia.FormCopiaReturn.TralasciaAll Then
                    End If

                Else
                    ' Names not yet on the connection are added directly, without any dialog.
                    mConn.Variabili.Add(v)
                    mLandadorApplication.Modificato = True
                    mLandadorApplication.Logger.WriteInfo(String.Format(Risorse.TestiCommon.ImportAdd, r, v.Name), True)
                End If


                ' Lets the form repaint and process messages between rows during a long import.
                Application.DoEvents()
            End If
        Next
    End Sub


    ''' <summary>
    ''' Imports whatever the user has selected, then closes the form.
    ''' </summary>
    Private Sub btnImporta_Click(sender As Object, e As EventArgs) Handles btnImporta.Click
        doImport()
        Close()
    End Sub

    Private Sub fg_AfterSelChange(sender As Object, e As RangeEventArgs) Handles fg.AfterSelChange
        ' With Ctrl+Shift held, the selection is widened to every row spanned by the old and new
        ' ranges together. For example, old rows 3–5 and new row 8 select rows 3 to 8.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) Then
            Dim minRow As Integer = Math.Min(e.OldRange.TopRow, e.NewRange.TopRow)
            Dim maxRow As Integer = Math.Max(e.OldRange.BottomRow, e.NewRange.BottomRow)

            For r As Integer = minRow To maxRow
                fg.Rows(r).Selected = True
            Next
        End If
        ' Import stays disabled until the grid holds a valid selection.
        Me.btnImporta.Enabled = fg.Selection.IsValid
    End Sub
    Private Sub rendering()
        ' The form takes the owner's background colour only when the owner uses a non-default
        ' colour, and it keeps the grid's empty area at the window colour.
        If Not Me.Owner.BackColor = SystemColors.Control Then
            Me.BackColor = Me.Owner.BackColor
            Me.fg.Styles.EmptyArea.BackColor = SystemColors.Window
        End If
    End Sub

    Private Sub frmLoad(sender As Object, e As EventArgs) Handles Me.Load
        Me.Icon = AssemblyVersion.Icon
        ' Makes the header row 20% taller; for example, a height of 20 becomes 24.
        Dim h As Integer = CInt(fg.Rows(0).HeightDisplay * 1.2)
        fg.Rows(0).HeightDisplay = h
        rendering()
        With fg
            ' Columns are looked up by their bound field names and given localised captions.
            .Cols("Name").Caption = Risorse.TestiComuni.Nome
            .Cols("AREA").Caption = Risorse.TestiComuni.Tipo
            .Cols("ADDR").Caption = Risorse.TestiComuni.Indirizzo
            .Cols("StringSizeToString").Caption = Risorse.TestiComuni.Dimensione
            .Cols("TYPE").Caption = Risorse.TestiComuni.TipoDato
            .Cols("COMMENT").Caption = Risorse.TestiComuni.Descrizione
        End With

        '---------------------------------------------
        'se variabile esiste evidenzio variabile 
        'presente e deseleziono quella 
        '---------------------------------------------
        With fg
            Dim sNormal As CellStyle = .Styles("Normal")
            ' The highlight style copies Normal and changes only the background, taken from the
            ' colour shown on lblColor.
            Dim newStyle As CellStyle = .Styles.Add("Normal2", sNormal)
            newStyle.BackColor = Me.lblColor.BackColor

            ' Rows already present on the connection are coloured and left unselected, so a plain
            ' Import skips them unless the user selects them.
            For r As Integer = .Rows.Fixed To .Rows.Count - 1
                Dim vr As VariablesDS.VariablesRow = DirectCast(CType(.Rows(r).DataSource, System.Data.DataRowView).Row, VariablesDS.VariablesRow)
                If mConn.IsPresent(vr.NAME) Then
                    .Rows(r).Style = newStyle
                Else
                    .Rows(r).Selected = True
                End If
            Next
        End With

    End Sub

    Private Sub btnImportaAll_Click(sender As Object, e As EventArgs) Handles btnImportaAll.Click
        'seleziono tutto e chiamo doImport
        With fg
            ' Selects every data row, so each clash goes through the copy dialog in doImport.
            For r As Integer = .Rows.Fixed To .Rows.Count - 1
                .Rows(r).Selected = True
            Next
        End With

        doImport()
        Close()
    End Sub

    Private Sub btnImportAllNotPresent_Click(sender As Object, e As EventArgs) Handles btnImportAllNotPresent.Click
        'seleziono e chiamo doImport
        With fg
            ' Selects only rows whose names are absent at this moment. The selection is recomputed
            ' here rather than relying on what the user picked.
            For r As Integer = .Rows.Fixed To .Rows.Count - 1
                Dim vr As VariablesDS.VariablesRow = DirectCast(CType(.Rows(r).DataSource, System.Data.DataRowView).Row, VariablesDS.VariablesRow)
                If mConn.IsPresent(vr.NAME) Then
                    .Rows(r).Selected = False
                Else
                    .Rows(r).Selected = True
                End If
            Next
        End With

        doImport()
        Close()
    End Sub
End Class
End Namespace
