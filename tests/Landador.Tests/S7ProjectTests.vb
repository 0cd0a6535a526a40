Imports System.IO
Imports Landador.S7Project

Public Class S7ProjectTests

    ''' <summary>
    ''' The source goes through a temporary file because GetVariablesFromSource reads a path. The
    ''' file is deleted in Finally, even when parsing throws.
    ''' </summary>
    Private Shared Function parse(source As String) As DataSet.VariablesDS.VariablesDataTable
        Dim file As String = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(file, source)
            Return Sources.GetVariablesFromSource(file)
        Finally
            IO.File.Delete(file)
        End Try
    End Function

    <Fact>
    Public Sub SourceGivesClassicOffsetsForEachKindOfMember()
        ' With optimized access off, members get classic packed offsets: bools share a byte, and
        ' other members start on even addresses.
        Dim t = parse("DATA_BLOCK DB 7" & vbLf & "{ S7_Optimized_Access := 'FALSE' }" & vbLf & "STRUCT" & vbLf &
                      " Start : Bool; // avvio" & vbLf & " Stop : Bool;" & vbLf & " Count : Int := 5;" & vbLf & " Mode : Byte;" & vbLf &
                      " Speed : Real;" & vbLf & " Name : String[20];" & vbLf & " Values : Array[0..9] of Int;" & vbLf &
                      " Motor : Struct" & vbLf & "  On : Bool;" & vbLf & "  Rpm : DInt;" & vbLf & " END_STRUCT;" & vbLf &
                      " Pts : Array[1..2] of Struct" & vbLf & "  x : Int;" & vbLf & "  y : Byte;" & vbLf & " END_STRUCT;" & vbLf &
                      " Last : Byte;" & vbLf & "END_STRUCT;" & vbLf & "BEGIN" & vbLf & " Count := 5;" & vbLf & "END_DATA_BLOCK")
        ' The dictionary is keyed by NAME, and the Keys assert depends on the order in which the
        ' rows were added.
        Dim rows = t.Rows.Cast(Of DataSet.VariablesDS.VariablesRow)().ToDictionary(Function(r) r.NAME)

        Assert.Equal({"Start", "Stop", "Count", "Mode", "Speed", "Name", "Values", "Motor.On", "Motor.Rpm", "Pts", "Last"}, rows.Keys.ToArray())
        Assert.True(rows.Values.All(Function(r) r.AREA = "DB7" AndAlso r.BlockNumber = 7))
        ' A worked trace: Count starts at 2, after the bool byte; Name (String[20], 22 bytes) runs
        ' from 10 to 32; ten Ints end at 52; Motor's DInt sits at 54 and the struct ends at 58;
        ' each Pts element (3 bytes padded to 4) takes 4 bytes, so Last is at 66.
        Assert.Equal({0, 0, 2, 4, 6, 10, 32, 52, 54, 58, 66}, rows.Values.Select(Function(r) r.ADDR).ToArray())
        ' BIT is -1 for every member that is not a Bool.
        Assert.Equal({0, 1, -1, -1, -1, -1, -1, 0, -1, -1, -1}, rows.Values.Select(Function(r) r.BIT).ToArray())
        Assert.Equal("STRING[20]", rows("Name").TYPE)
        Assert.Equal(20, rows("Name").StringSize)
        Assert.Equal({"ARRAY_INT", "10"}, {rows("Values").TYPE, CStr(rows("Values")("StringSizeToString"))})
        ' For an array of structs, StringSize holds the total size: 2 elements × 4 bytes.
        Assert.Equal(8, rows("Pts").StringSize)
        Assert.Equal("avvio", rows("Start").COMMENT)
    End Sub

    <Fact>
    Public Sub SourceWithUnknownTypeThrowsNamingTheLine()
        Dim ex = Assert.Throws(Of FormatException)(Function() parse("DATA_BLOCK DB 1" & vbLf & "STRUCT" & vbLf & " x : Foo;" & vbLf & "END_STRUCT;"))
        Assert.Contains("line 3", ex.Message)
    End Sub

    <Fact>
    Public Sub SourceWithBlockNamedBySymbolOnlyThrowsNamingTheLine()
        Dim ex = Assert.Throws(Of FormatException)(Function() parse("DATA_BLOCK ""Ricetta""" & vbLf & "STRUCT" & vbLf & " x : Int;" & vbLf & "END_STRUCT;"))
        Assert.Contains("line 1", ex.Message)
    End Sub

End Class
