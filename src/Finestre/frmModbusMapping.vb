' Maps source variables onto a Modbus slave memory area by drag and drop. On load, the slave
' control is filled from the project's slaves, variable dictionary and mappings, and ctlS7 from
' the project's connections. Each drop runs two passes over the dropped list: the first counts the
' registers the drop will occupy so the slave control can clear that range, and the second creates
' one Modbus Variable per item at consecutive addresses and records a Mapping for it. The Setting
' property saves and restores the window layout, and every change marks the application as
' modified.
Imports Landador.Controlli
Imports Landador.Driver
Imports Landador.Modbus
Imports System.Reflection
Imports Landador.Mapping
Imports Landador.ModbusUI
Imports Landador.Controlli.Drawing
Imports Landador.Driver.Objects
Imports Landador.Driver.DB

Namespace Finestre
Friend Class frmModbusMapping 
    Private mInitOK As Boolean
    Private mProject As Project
    Private mLandadorApplication As LandadorApplication
    Private mModificato As Boolean
    Private mIsOK As Boolean
    Private mEP As New ErrorProvider()

    ''' <summary>
    ''' Keeps the application and its Progetto, which form_Load and every drop read from, so the
    ''' project must already be loaded when the form is built.
    ''' </summary>
    Public Sub New(ByVal ma As LandadorApplication)
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        mLandadorApplication = ma
        mProject = ma.Progetto
        mInitOK = True
    End Sub

    Public Property Setting() As MappingSetting
        Get
            ' Each Get returns a new snapshot, so changing it does not move the form until it is
            ' assigned back through Set.
            Dim s As MappingSetting = New MappingSetting()
            s.Left = Me.Left
            s.Top = Me.Top
            s.Width = Me.Width
            s.Height = Me.Height
            s.SplitPosizion = VSplitter.SplitPosition
            s.State = Me.WindowState
            s.LeftSplitPosizion = ModbusSlave.SplitPosizion
            s.RightSplitPosizion = ctlS7.SplitPosizion
            ' Colonne di GridVar
            s.RightGrdColumnsWidth.Clear()
            s.RightGrdColumnsWidth.AddRange(ctlS7.GrdColumnsWidth)
            Return s
        End Get
        Set(ByVal value As MappingSetting)
            If value IsNot Nothing Then
                With value
                    Me.SetBounds(.Left, .Top, .Width, .Height)
                    ' A minimized layout reopens as Normal; this writes into the passed setting
                    ' object itself.
                    If .State = FormWindowState.Minimized Then
                        .State = FormWindowState.Normal
                    End If
                    Me.WindowState = .State
                    VSplitter.SplitPosition = .SplitPosizion
                    ' Zero or negative stored positions keep the controls' current splits, while
                    ' VSplitter is always applied.
                    If .LeftSplitPosizion > 0 Then
                        ModbusSlave.SplitPosizion = .LeftSplitPosizion
                    End If
                    If .RightSplitPosizion > 0 Then
                        ctlS7.SplitPosizion = .RightSplitPosizion
                    End If
                    ' Colonne grid associazioni
                    ctlS7.GrdColumnsWidth = .RightGrdColumnsWidth
                End With
            End If
        End Set
    End Property

    Private Sub rendering()
        ' Owner is read without a check, so the form must be shown with an owner; with the default
        ' control color the designer colors stay untouched.
        If Owner.BackColor <> SystemColors.Control Then
            Me.BackColor = Owner.BackColor
            Dim c1 As Color = Me.BackColor
            Dim c2 As Color = c1.DarkColor(15)
            Dim c3 As Color = c1.DarkColor(30)
            VSplitter.BackColor = c3
        End If
    End Sub

    Private Sub form_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.Icon = AssemblyVersion.Icon
        rendering()
        ' Both controls are filled only here, so changes made to the project elsewhere are not
        ' shown until the form is loaded again.
        ModbusSlave.UpdateTV(mProject.Slaves, mProject.DictionaryVars, mProject.Mappings)
        ctlS7.UpdateTV(mProject.Connessioni)
    End Sub

    '---------------------------------
    ' Drag and drop
    '---------------------------------

    Private Sub ModbusSlave_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ModbusSlave.DragDrop
        ' Only data carrying a List(Of Variabile) is handled; any other drag format yields Nothing
        ' and the drop is ignored.
        Dim obj As Object = e.Data.GetData(GetType(List(Of Variabile)))
        If obj IsNot Nothing Then
            Dim variabili As List(Of Variabile) = CType(obj, List(Of Variabile))
            dragDropVar(variabili)
        End If
    End Sub

    Private Sub dragDropVar(ByVal variabili As List(Of Variabile))
        Dim vp As Variabile
        Dim vm As Variable
        Dim addr As UShort
        Dim bitStartingAddress As Integer
        Dim lngWordCount As Integer
        ' Bit corrente durante il conteggio dei registri coinvolti dall'inserimento dei dati
        Dim bitS As Integer
        ' Viene preso in esame il primo spazio disponibile
        ' Verifica se il primo spazio disponibile è esaurito
        Dim freeAddr As Boolean ' se TRUE, ci sono addr non utilizzati
        Dim varFreeAddr As Boolean
        ' When no starting row is available, the drop adds nothing and the modified flag is not
        ' set.
        If ModbusSlave.GetStartingRow(addr, bitStartingAddress) Then
            ' Verifico quanti registri modbus verranno interessati.
            lngWordCount = 0
            ' Only completed registers are counted for BOOLs, e.g. starting at bit 14, three BOOLs
            ' take bitS to 15, then to 16 which wraps to 0 and counts one word, then to 1, giving
            ' lngWordCount 1.
            bitS = bitStartingAddress
            freeAddr = True
            For Each vp In variabili
                If ModbusSlave.MemoryArea.IsRegisterArea AndAlso vp.TipoDati = ProtocolDataType.TYPE_BOOL Then
                    ' Siamo nell'area dei registri
                    ' Non si effettua il controllo su NumeroBytes, perchè ConvertVars lo ignora.
                    bitS += 1
                    If bitS = 16 Then
                        bitS = 0
                        lngWordCount += 1
                    End If
                Else ' Siamo nell'area dei bit
                    freeAddr = False
                    ' Any non-BOOL value, or any value outside a register area, counts as whole
                    ' words, e.g. NumeroBytes 4 adds 2 and a byte or a coil 1; it also clears
                    ' freeAddr, so freeAddr stays True only when every dropped item is a register-area BOOL.
                    lngWordCount += Math.Max(1, (vp.NumeroBytes + 1) \ 2)
                    ' Gli array di byte partono dalla parole successiva.
                    If bitS > 0 Then
                        ' 07/01/2009 Gestiti orfani
                        lngWordCount += 1
                        bitS = 0
                    End If
                End If
            Next
            ' Rimuove le variabili Modbus
            ModbusSlave.EliminaVariabili(freeAddr, addr, lngWordCount)

            ' Inserisce le variabili modbus
            varFreeAddr = False
            For Each vp In variabili
                ' After a BOOL left at bit 5, an INT moves to addr + 1 at bit 0 instead of sharing
                ' the partly used register.
                If varFreeAddr AndAlso vp.TipoDati <> ProtocolDataType.TYPE_BOOL Then
                    ' 07/01/2009 Gestiti orfani
                    bitStartingAddress = 0
                    addr += 1
                    varFreeAddr = False
                End If
                vm = New Variable
                With vm
                    ' The name is generated before the variable is added, and the Add below makes
                    ' the next call see it as taken.
                    .Name = GetVarName(ModbusSlave.MemoryArea)
                    .AddressBase1 = addr
                    .DataType = convertDataType(CType(vp.TipoDati, ProtocolDataType))
                    .Length = vp.Length
                    ' Register-area BOOLs fill bits 0 to 15 of one address; the sixteenth one
                    ' wraps to bit 0 of the next address.
                    If ModbusSlave.MemoryArea.IsRegisterArea AndAlso vp.TipoDati = ProtocolDataType.TYPE_BOOL Then
                        ' Siamo nell'area dei registri
                        .Bit = bitStartingAddress
                        bitStartingAddress += 1
                        If bitStartingAddress = 16 Then
                            bitStartingAddress = 0
                            addr += 1
                            varFreeAddr = False
                        Else
                            varFreeAddr = True
                        End If
                    Else
                        ' Siamo nell'area dei bit
                        .Bit = -1
                        bitStartingAddress = 0
                        ' Values advance by their word count, e.g. NumeroBytes 4 moves addr on by 2,
                        ' a byte or a coil by 1.
                        addr += CType(Math.Max(1, (vp.NumeroBytes + 1) \ 2), UShort)
                    End If
                End With
                ModbusSlave.MemoryArea.Variables.Add(vm)

                ' Each new Modbus variable is paired with its source, added to the project's
                ' mapping list and keyed by the variable in DictionaryVars.
                Dim m As Mapping.Mapping = New Mapping.Mapping(New S7Map(vp), New ModbusSlaveMap(vm))
                mProject.Mappings.Add(m)
                mProject.DictionaryVars.Add(vm, m)
            Next
            ModbusSlave.UpdateGrid()
            ' Set once, after the grid is refreshed, and only when at least the starting row was
            ' found.
            mLandadorApplication.Modificato = True
        End If

    End Sub

    Private Sub ModbusSlave_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ModbusSlave.TextChanged
        mLandadorApplication.Modificato = True
    End Sub

    '--------------------------------------------------------------------------------
    ' Funzioni per generazione automatica nome nuova variabile
    '--------------------------------------------------------------------------------
    Private Shared Function GetVarName(ByVal ma As MemoryArea) As String
        ' Static w keeps its value between calls and is shared by every memory area, so names are
        ' growing decimal numbers, e.g. an area holding "0" and "1" with w at 0 returns "2".
        Static w As Integer
        While ma.Variables.Contains(w.ToString)
            w += 1
        End While
        Return w.ToString
    End Function

    ''' <summary>
    ''' Byte, BCD and the small signed types all become signed word types, and byte arrays become
    ''' signed word arrays; any type not listed returns the enum's default value.
    ''' </summary>
    Private Function convertDataType(ByVal t As ProtocolDataType) As ModbusSlaveDataType
        Select Case t
            Case ProtocolDataType.TYPE_BOOL : Return ModbusSlaveDataType.Bit
            Case ProtocolDataType.TYPE_BCD : Return ModbusSlaveDataType.WordInteger
            Case ProtocolDataType.TYPE_BYTE : Return ModbusSlaveDataType.WordInteger
            Case ProtocolDataType.TYPE_INT, ProtocolDataType.TYPE_SINT, ProtocolDataType.TYPE_USINT : Return ModbusSlaveDataType.WordInteger
            Case ProtocolDataType.TYPE_WORD, ProtocolDataType.TYPE_UINT : Return ModbusSlaveDataType.WordUnsignedInteger
            Case ProtocolDataType.TYPE_DINT : Return ModbusSlaveDataType.DWordInteger
            Case ProtocolDataType.TYPE_DWORD, ProtocolDataType.TYPE_UDINT : Return ModbusSlaveDataType.DWordUnsignedInteger
            Case ProtocolDataType.TYPE_REAL : Return ModbusSlaveDataType.DWordFloatingPoint

            Case ProtocolDataType.TYPE_ARRAY_BYTE : Return ModbusSlaveDataType.ArrayWordInteger
            Case ProtocolDataType.TYPE_ARRAY_INT, ProtocolDataType.TYPE_ARRAY_SINT, ProtocolDataType.TYPE_ARRAY_USINT : Return ModbusSlaveDataType.ArrayWordInteger
            Case ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_ARRAY_UINT : Return ModbusSlaveDataType.ArrayWordUnsignedInteger
            Case ProtocolDataType.TYPE_ARRAY_DINT : Return ModbusSlaveDataType.ArrayDWordInteger
            Case ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_UDINT : Return ModbusSlaveDataType.ArrayDWordUnsignedInteger
            Case ProtocolDataType.TYPE_ARRAY_REAL : Return ModbusSlaveDataType.ArrayDWordFloatingPoint
        End Select
    End Function

    '--------------------------------------------------------------------------------
    ' Gestione Comandi
    '--------------------------------------------------------------------------------
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The help topic is taken from the form's Tag, which must be set before Help is pressed.
        mLandadorApplication.HTMLHelp.VisualizzaTopic(Tag.ToString, Nothing)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Works like Close: it only shuts the form, since drops have already been written to the
    ''' project.
    ''' </summary>
    Private Sub btnModbusSlave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModbusSlave.Click
        Me.Close()
    End Sub
End Class
End Namespace
