Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Landador.Driver
Imports Landador.Finestre
Imports Landador.Modbus

''' <summary>
''' The main window's jobs on a shown frmMain (run under xvfb-run): CSV export/import, paste and
''' the loading of saved values. Private steps of the window are called by name.
''' </summary>
Public Class WindowsTests
    Implements IDisposable

    ''' <summary>
    ''' The shown main window that every test builds its connections on and drives through menus,
    ''' grid calls and reflected private methods.
    ''' </summary>
    Private ReadOnly mForm As frmMain
    ''' <summary>
    ''' The temp file name carries a fresh GUID, so no two test instances share a values file;
    ''' Dispose deletes it if a test wrote it.
    ''' </summary>
    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "WindowsTests" & Guid.NewGuid().ToString("N") & ".S7val")

    Public Sub New()
        ' The application object comes from a shared module and outlives this window, so each test
        ' re-initialises it and resets its settings before building its own frmMain.
        Dim app As LandadorApplication = modMain.LandadorApplication
        app.Init(True, True)
        ' The window starts on a new project whatever the saved settings say.
        app.Setting.CaricaUltimaConf = False
        app.Setting.Avviato = False
        app.Setting.AvviaRidotto = False
        mForm = New frmMain(app)
        ' The form and the logger are wired to the application before Show, so code that runs
        ' while the window loads already finds them.
        app.FormMain = mForm
        app.Logger.LogControl = mForm.LogControl
        mForm.Show()
        ' Pumps pending messages so the load and layout events finish before a test touches the
        ' window.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The application object is shared across test instances, so the modified flag left by
        ' this test's edits is reset before the window is disposed.
        modMain.LandadorApplication.Modificato = False
        mForm.Dispose()
        If File.Exists(mFile) Then File.Delete(mFile)
    End Sub

    ''' <summary>
    ''' Looks up a non-public instance method of frmMain by name; an unknown name leaves GetMethod
    ''' returning Nothing and the Invoke fails, and an exception thrown inside the method comes back
    ''' wrapped in a TargetInvocationException.
    ''' </summary>
    Private Function chiama(nome As String, ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(nome, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(mForm, args)
    End Function

    ''' <summary>
    ''' Adds the variables in the given order, registers the connection with the window and selects
    ''' its tree node, so the window's commands act on this connection.
    ''' </summary>
    Private Function connessione(nome As String, ParamArray vars() As Variabile) As Connessione
        Dim c As New Connessione With {.Name = nome}
        For Each v As Variabile In vars
            c.Variabili.Add(v)
        Next
        mForm.AddConnessione(c)
        mForm.TV.SelectedNode = mForm.GetNodoConnessione(c)
        Return c
    End Function

    ''' <summary>Answers the next duplicate-name dialog with its first button, Overwrite.</summary>
    Private Shared Sub sovrascrivi()
        ' A Windows Forms timer ticks on the UI thread only while messages are pumped, which a
        ' modal dialog's loop does; so this must be armed before the call that opens the dialog,
        ' and it polls every 50 ms until one appears.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.OfType(Of frmMsgCopia)().FirstOrDefault()
                               If f Is Nothing Then Return
                               t.Stop()
                               ' The first Button in the dialog's Controls collection is taken as
                               ' Overwrite, as the summary above states.
                               f.Controls.OfType(Of Button)().First().PerformClick()
                           End Sub
        t.Start()
    End Sub

    Private Shared Function intero(nome As String, indirizzo As Integer) As Variabile
        ' An INT in DB1 with Bit -1, meaning no bit address.
        Return New Variabile With {.Name = nome, .Tipo = ProtocolArea.DataBlock, .DataBlock = 1, .Indirizzo = indirizzo,
            .TipoDati = ProtocolDataType.TYPE_INT, .Bit = -1, .RefreshTime = 500, .Attivo = True, .Description = "d"}
    End Function

    <Fact>
    Public Sub CsvExportReadsBackRejectsAnOutOfRangeRowAndImportsOverwriteTheLength()
        Dim b As New Variabile With {.Name = "Marcia", .Tipo = ProtocolArea.Merker, .DataBlock = 1, .Indirizzo = 10,
            .TipoDati = ProtocolDataType.TYPE_BOOL, .Bit = 3, .RefreshTime = 1000, .Attivo = False, .Description = "motore"}
        ' Giri sits at 65535 so the export carries the highest address that the import below is
        ' expected to accept back.
        Dim csv As String = CStr(chiama("getExportStr", connessione("PLC1", b, intero("Giri", 65535))))
        Assert.StartsWith("Name;Type;DataBlock;Address;BitAddress;DataType;Length;RefreshTime;Active;Description" & Environment.NewLine, csv)

        Dim dst As Connessione = connessione("PLC2")
        ' The appended row asks for address 65536, one past that top; only the two exported names
        ' are expected to survive the import.
        chiama("doImport", dst, csv & "Troppo;DataBlock;1;65536;-1;TYPE_INT;1;1000;True;x" & vbCrLf)

        Assert.Equal({"Marcia", "Giri"}, dst.Variabili.Select(Function(v) v.Name).ToArray())
        Dim r As Variabile = dst.Variabili(0)
        ' The enums are cast to Integer so all five fields compare in one array.
        Assert.Equal({CInt(ProtocolArea.Merker), 10, 3, CInt(ProtocolDataType.TYPE_BOOL), 1000}, {r.Tipo, r.Indirizzo, r.Bit, r.TipoDati, r.RefreshTime})
        Assert.False(r.Attivo)
        Assert.Equal("motore", r.Description)
        Assert.Equal(65535, dst.Variabili(1).Indirizzo)

        sovrascrivi()
        ' The header ends with Environment.NewLine, which ends in LF on both Windows and Linux, so
        ' IndexOf(vbLf)+1 keeps exactly the header line; the single row reuses the name Giri and
        ' so raises the duplicate dialog that sovrascrivi answers.
        chiama("doImport", dst, csv.Substring(0, csv.IndexOf(vbLf) + 1) & "Giri;DataBlock;1;4;-1;TYPE_STRING;8;1000;True;x" & vbCrLf)
        Assert.Equal({CInt(ProtocolDataType.TYPE_STRING), 8}, {dst.Variabili(1).TipoDati, dst.Variabili(1).Length})

        Dim s7 As New S7Project.DataSet.VariablesDS.VariablesDataTable()
        ' A row named like the existing Marcia, with STRING[6] and length 6, so importing it goes
        ' through the same duplicate dialog.
        s7.AddVariablesRow("Marcia", "DB1", 1, 20, -1, "STRING[6]", 6, "y")
        Using f As New frmImportS7(modMain.LandadorApplication, s7, dst)
            f.Show(mForm)
            sovrascrivi()
            ' The click handler is called directly with a null sender, which stands in for the
            ' user pressing Import All.
            GetType(frmImportS7).GetMethod("btnImportaAll_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {Nothing, EventArgs.Empty})
        End Using
        ' r was read before both overwrites, so this checks that the S7 import changed the
        ' existing Variabile in place rather than replacing it.
        Assert.Equal({CInt(ProtocolDataType.TYPE_STRING), 6}, {r.TipoDati, r.Length})
    End Sub

    <Fact>
    Public Sub CopiedRowsPasteUnderANewName()
        Dim conn As Connessione = connessione("PLC1", intero("V1", 0))
        mForm.TabControl.SelectedTab = mForm.tpVariabili
        Application.DoEvents()
        ' Row 1 is the first variable's row; the window has to be showing the variables page, and
        ' the grid has to be the active control, for Copy and Paste to act on the grid.
        mForm.GridSelection(1)
        mForm.ActiveControl = mForm.grdVariabili
        mForm.msEditCopia.PerformClick()
        mForm.msEditIncolla.PerformClick()

        Assert.Equal({"V1", "V2"}, conn.Variabili.Select(Function(v) v.Name).ToArray())
        ' The pasted row must be its own object, not a second reference to V1.
        Assert.NotSame(conn.Variabili(0), conn.Variabili(1))
    End Sub

    <Fact>
    Public Sub SavedValuesLoadOnlyOnVariablesOfTheSameKind()
        Dim conn As Connessione = connessione("PLC1", intero("A", 0), intero("B", 2))
        Application.DoEvents()
        chiama("salvaValori", mFile)
        ' After saving, B becomes a DINT, so its saved INT value no longer matches its kind while
        ' A's still does.
        conn.Variabili(1).TipoDati = ProtocolDataType.TYPE_DINT
        chiama("caricaValori", mFile)

        Assert.Equal(mFile, conn.FileS7Val)
        ' Column 3 is the column the new-value test types into; row 1 (A) gets the loaded value
        ' and row 2 (B) gets none.
        Assert.NotNull(mForm.grdVariabili.GetUserData(1, 3))
        Assert.Null(mForm.grdVariabili.GetUserData(2, 3))
    End Sub

    <Fact>
    Public Sub PastedConnectionShowsItsAreaAndABitDuplicateWrapsToTheNextByte()
        ' Bit 7 is the last bit of byte 16, so a duplicate moving on to the next bit has to wrap
        ' to byte 17.
        Dim b As New Variabile With {.Name = "B", .Tipo = ProtocolArea.DataBlock, .DataBlock = 1, .Indirizzo = 16,
            .TipoDati = ProtocolDataType.TYPE_BOOL, .Bit = 7, .RefreshTime = 1000, .Attivo = True}
        Dim conn As Connessione = connessione("PLC1", b)
        Dim nodo As NodoConnessione = mForm.GetNodoConnessione(conn)
        Assert.Equal(1, nodo.Nodes.Count)

        Using f As New frmVariabili(modMain.LandadorApplication, nodo, b)
            f.Show(mForm)
            Application.DoEvents()
            GetType(frmVariabili).GetMethod("btnDuplica_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {Nothing, EventArgs.Empty})
        End Using
        ' Worked case: byte 16 bit 7 plus one bit gives byte 17 bit 0.
        Assert.Equal({17, 0}, {conn.Variabili(1).Indirizzo, conn.Variabili(1).Bit})
    End Sub

    <Fact>
    Public Sub VariableDialogsShowThePagedBit()
        For Each tipo As Type In {GetType(frmVariabili), GetType(frmVariabili200)}
            Dim b As New Variabile With {.Name = "B", .Tipo = ProtocolArea.DataBlock, .DataBlock = 1, .Indirizzo = 10,
                .TipoDati = ProtocolDataType.TYPE_BOOL, .Bit = 5, .RefreshTime = 1000, .Attivo = True}
            Dim conn As Connessione = connessione(tipo.Name, intero("I", 0), b)
            ' frmVariabili200 is paired with an S7-200 connection.
            If tipo Is GetType(frmVariabili200) Then conn.CpuType = CpuTypes.S7_200
            Using f As Form = CType(Activator.CreateInstance(tipo, modMain.LandadorApplication, mForm.GetNodoConnessione(conn), conn.Variabili(0)), Form)
                f.Show(mForm)
                tipo.GetMethod("doScroll", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {1})
                Assert.Equal(5, CType(tipo.GetProperty("cmbBit", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), ComboBox).SelectedIndex)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ConnectionDialogKeepsLogoTsapsAndStoresAnEvenMaxByteWhileRunning()
        Dim conn As Connessione = connessione("PLC1", intero("V", 0))
        conn.CpuType = CpuTypes.Logo
        conn.RemoteTSAP = &H301US
        Dim applica As MethodInfo = GetType(frmConnessioni).GetMethod("applica", BindingFlags.Instance Or BindingFlags.NonPublic)
        Using f As New frmConnessioni(modMain.LandadorApplication, mForm.GetNodoConnessione(conn))
            f.Show(mForm)
            f.txtDescrizione.Text = "x"
            ' Only the description changed, so the Logo remote TSAP &H301 must come through
            ' applica untouched.
            applica.Invoke(f, Nothing)
        End Using
        Assert.Equal(&H301US, conn.RemoteTSAP)

        mForm.msStrumentiSimulation.Checked = True
        ' Starts a simulated run, so the second dialog applies its settings while the connection
        ' is running.
        mForm.msStart.PerformClick()
        Try
            Using f As New frmConnessioni(modMain.LandadorApplication, mForm.GetNodoConnessione(conn))
                f.Show(mForm)
                ' An odd 101 is expected to be stored as the even 100.
                f.txtMaxByteData.Value = 101
                applica.Invoke(f, Nothing)
            End Using
        Finally
            ' Stopping in Finally keeps a failed assertion from leaving the simulation running for
            ' the next test.
            mForm.msStop.PerformClick()
            mForm.msStrumentiSimulation.Checked = False
        End Try
        Assert.Equal(100, conn.MaxByteData)
    End Sub

    <Fact>
    Public Sub ModbusDropPacksABoolThenWordsWithoutGapsAndKeepsTheNextVariable()
        Dim app As LandadorApplication = modMain.LandadorApplication
        Dim b As New Variabile With {.Name = "B", .Tipo = ProtocolArea.DataBlock, .DataBlock = 1, .Indirizzo = 10,
            .TipoDati = ProtocolDataType.TYPE_BOOL, .Bit = 0, .RefreshTime = 500, .Attivo = True}
        Dim conn As Connessione = connessione("PLC1", b, intero("A", 0), intero("C", 2))
        Dim hr As New MemoryArea With {.Name = "HR", .AreaType = MemoryAreaType.HoldingRegisters, .StartAddress = 1, .Size = 10}
        ' An existing register at base-1 address 4 in an area covering addresses 1 to 10.
        hr.Variables.Add(New Variable With {.Name = "old", .AddressBase1 = 4, .DataType = ModbusSlaveDataType.WordInteger})
        Dim slave As New ModbusSlave With {.Name = "S1", .IPAddress = "127.0.0.1"}
        slave.MemoryAreas.Add(hr)
        app.Progetto.Slaves.Add(slave)
        Try
            Using f As New frmModbusMapping(app)
                f.Show(mForm)
                Dim grd As DataGridView = GetType(ModbusUI.ModbusSlaveControl).GetField("_grd", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f.ModbusSlave)
                ' Row 0 is the drop target, so the dropped variables start at the area's first
                ' address.
                grd.CurrentCell = grd.Rows(0).Cells(0)
                GetType(frmModbusMapping).GetMethod("dragDropVar", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {conn.Variabili.ToList()})
            End Using
            ' old keeps address 4, and B, A and C, appended in drop order, take 1, 2 and 3 with no
            ' gap, so the BOOL uses one register and does not push the words past old.
            Assert.Equal({4, 1, 2, 3}, hr.Variables.Select(Function(v) CInt(v.AddressBase1)).ToArray())
        Finally
            ' The project's slaves, mappings and dictionary are shared, so they are emptied even
            ' when the test fails.
            app.Progetto.Slaves.Remove(slave)
            app.Progetto.Mappings.Clear()
            app.Progetto.DictionaryVars.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub ValueTypedInTheNewValueColumnIsWrittenWhileRunningAndUpdatesNeedNoSelectedNode()
        Dim v As Variabile = intero("Giri", 0)
        connessione("PLC1", v)
        mForm.msStrumentiSimulation.Checked = True
        mForm.msStart.PerformClick()
        Try
            mForm.grdVariabili.SetData(1, 3, "55")
            ' Gives the simulated write up to about 200 ms of pumped messages to land before the
            ' value is checked.
            For i = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next
            ' An INT variable holds its value as a Short, hence CShort.
            Assert.Equal(CShort(55), v.Value)
            mForm.TV.SelectedNode = Nothing
            ' Refreshing with no tree node selected must not throw; the test passes if this call
            ' returns.
            mForm.VariablesUpdate(mForm.GetNodoConnessione(v.Connessione))
        Finally
            mForm.msStop.PerformClick()
            mForm.msStrumentiSimulation.Checked = False
        End Try
    End Sub

    <Fact>
    Public Sub SavedValuesWriteBackAsSavedAndClearingWritesNothing()
        Dim t As New Variabile With {.Name = "Testo", .Tipo = ProtocolArea.DataBlock, .DataBlock = 1, .Indirizzo = 0,
            .TipoDati = ProtocolDataType.TYPE_STRING, .Length = 8, .Bit = -1, .RefreshTime = 500, .Attivo = True}
        Dim b As New Variabile With {.Name = "Bit1", .Tipo = ProtocolArea.DataBlock, .DataBlock = 1, .Indirizzo = 10,
            .TipoDati = ProtocolDataType.TYPE_BOOL, .Bit = 1, .RefreshTime = 500, .Attivo = True}
        connessione("PLC1", t, b)
        mForm.msStrumentiSimulation.Checked = True
        mForm.msStart.PerformClick()
        Try
            t.WriteValue("abc")
            b.WriteValue(True)
            chiama("salvaValori", mFile)
            t.WriteValue("x")
            b.WriteValue(False)
            ' Loading after the changes restores the saved values, and scriviValori(False) then
            ' writes them to the variables.
            chiama("caricaValori", mFile)
            chiama("scriviValori", False)
            Assert.Equal({"abc", "True"}, {t.ValoreToString, b.ValoreToString})
            ' After cancellaValori nothing is written, so the text stays at the value written back
            ' before, abc.
            chiama("cancellaValori")
            Assert.Equal("abc", t.ValoreToString)
        Finally
            mForm.msStop.PerformClick()
            mForm.msStrumentiSimulation.Checked = False
        End Try
    End Sub
End Class
