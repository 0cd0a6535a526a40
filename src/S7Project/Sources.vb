Imports System.IO
Imports System.Text.RegularExpressions
Imports Landador.S7Project.DataSet

Namespace S7Project

    ''' <summary>
    ''' Reads the variables of the data blocks in a TIA Portal / STEP 7 DB source file (*.db):
    ''' DATA_BLOCK ... STRUCT ... END_STRUCT; BEGIN ... END_DATA_BLOCK, with the classic
    ''' (non-optimised) layout: BOOLs pack into bits, one-byte types take the next byte, every other
    ''' type, STRING, ARRAY and STRUCT starts on an even byte, and an ARRAY or STRUCT ends on one.
    ''' Members of a STRUCT become variables named Parent.Member.
    ''' </summary>
    Public NotInheritable Class Sources

        Private Shared ReadOnly SizeOf As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"BOOL", 0}, {"BYTE", 1}, {"CHAR", 1}, {"SINT", 1}, {"USINT", 1},
            {"INT", 2}, {"WORD", 2}, {"UINT", 2}, {"S5TIME", 2}, {"DATE", 2}, {"WCHAR", 2},
            {"DINT", 4}, {"DWORD", 4}, {"UDINT", 4}, {"REAL", 4}, {"TIME", 4}, {"TIME_OF_DAY", 4}, {"TOD", 4},
            {"LINT", 8}, {"LWORD", 8}, {"ULINT", 8}, {"LREAL", 8}, {"LTIME", 8}, {"LTIME_OF_DAY", 8}, {"LTOD", 8},
            {"DATE_AND_TIME", 8}, {"DT", 8}, {"DATE_AND_LTIME", 8}, {"LDT", 8}, {"DTL", 12}}

        ''' <summary>Element types that ProtocolDataType has a TYPE_ARRAY_ member for.</summary>
        Private Shared ReadOnly ArrayElements As New HashSet(Of String)({"BYTE", "INT", "WORD", "DINT", "DWORD", "REAL", "SINT", "USINT", "UINT", "UDINT", "LINT", "LWORD", "ULINT", "LREAL"}, StringComparer.OrdinalIgnoreCase)

        Private Shared ReadOnly ArrayType As New Regex("^ARRAY\s*\[(.+)\]\s*OF\s+(.+)$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly StringType As New Regex("^(W?STRING)\s*(\[\s*(\d+)\s*\])?$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly Declaration As New Regex("^""?([^"":]+?)""?\s*:\s*(.+?)\s*(:=.*)?;?$")
        Private Shared ReadOnly BlockHeader As New Regex("^DATA_BLOCK\s+(?:DB\s*(\d+)|""([^""]*)""|(\S+))", RegexOptions.IgnoreCase)

        ''' <summary>The byte and bit where the next member goes.</summary>
        Private Class Layout
            Public ByteOffset As Integer
            Public BitOffset As Integer

            Public Sub CloseBits()
                If BitOffset > 0 Then ByteOffset += 1 : BitOffset = 0
            End Sub

            Public Sub AlignEven()
                CloseBits()
                If ByteOffset Mod 2 <> 0 Then ByteOffset += 1
            End Sub
        End Class

        ''' <summary>A STRUCT being read: its name prefix and where it started.</summary>
        Private Class OpenStruct
            Public Prefix As String
            Public Start As Integer
            Public Row As VariablesDS.VariablesRow
            Public Count As Integer
            Public Layout As Layout
        End Class

        ''' <summary>
        ''' Returns a row for each variable of each data block in the file. A line that cannot be
        ''' read throws an exception whose message names the file and the line.
        ''' </summary>
        Public Shared Function GetVariablesFromSource(file As String) As VariablesDS.VariablesDataTable
            Dim table As New VariablesDS.VariablesDataTable()
            Dim lines() As String = IO.File.ReadAllLines(file)
            Dim blockNumber As Integer = -1
            Dim inDeclaration As Boolean = False
            Dim structs As New Stack(Of OpenStruct)
            Dim layout As Layout = Nothing

            For n As Integer = 0 To lines.Length - 1
                Dim text As String = lines(n)
                Dim comment As String = String.Empty
                Dim c As Integer = text.IndexOf("//")
                If c >= 0 Then comment = text.Substring(c + 2).Trim() : text = text.Substring(0, c)
                text = Regex.Replace(text, "\{[^}]*\}", String.Empty).Trim()
                If text.Length = 0 Then Continue For

                Try
                    Dim header As Match = BlockHeader.Match(text)
                    If header.Success Then
                        If Not header.Groups(1).Success Then Throw New FormatException("no DB number")
                        blockNumber = CInt(header.Groups(1).Value)
                        inDeclaration = False
                        structs.Clear()
                        layout = New Layout()
                    ElseIf blockNumber < 0 Then
                        Continue For
                    ElseIf Not inDeclaration Then
                        If layout IsNot Nothing AndAlso Regex.IsMatch(text, "^(STRUCT|VAR)\b", RegexOptions.IgnoreCase) Then
                            inDeclaration = True
                            structs.Push(New OpenStruct With {.Prefix = String.Empty, .Layout = layout})
                        ElseIf Regex.IsMatch(text, "^END_DATA_BLOCK", RegexOptions.IgnoreCase) Then
                            blockNumber = -1
                        End If
                    ElseIf Regex.IsMatch(text, "^(END_STRUCT|END_VAR)\s*;?$", RegexOptions.IgnoreCase) Then
                        Dim closed As OpenStruct = structs.Pop()
                        closed.Layout.AlignEven()
                        If structs.Count = 0 Then
                            ' The declaration ends; BEGIN ... END_DATA_BLOCK only holds start values.
                            inDeclaration = False
                            layout = Nothing
                        ElseIf closed.Row IsNot Nothing Then
                            ' An array of structs: the elements repeat the first one's size.
                            Dim size As Integer = closed.Layout.ByteOffset - closed.Start
                            closed.Row("StringSize") = size * closed.Count
                            structs.Peek().Layout.ByteOffset = closed.Start + size * closed.Count
                        End If
                    Else
                        Dim d As Match = Declaration.Match(text)
                        If Not d.Success Then Throw New FormatException(text)
                        readDeclaration(table, structs, blockNumber, d.Groups(1).Value.Trim(), d.Groups(2).Value.Trim(), comment)
                    End If
                Catch ex As Exception
                    Throw New FormatException(String.Format("{0}, line {1}: cannot read ""{2}"" ({3})", Path.GetFileName(file), n + 1, lines(n).Trim(), ex.Message), ex)
                End Try
            Next

            If inDeclaration Then Throw New FormatException(String.Format("{0}: END_STRUCT missing", Path.GetFileName(file)))
            Return table
        End Function

        Private Shared Sub readDeclaration(table As VariablesDS.VariablesDataTable, structs As Stack(Of OpenStruct), blockNumber As Integer, name As String, type As String, comment As String)
            Dim parent As OpenStruct = structs.Peek()
            Dim l As Layout = parent.Layout
            Dim fullName As String = parent.Prefix & name
            Dim area As String = "DB" & blockNumber

            ' Members of an array's struct only count for its size.
            Dim emit As Boolean = Not structs.Any(Function(o) o.Row IsNot Nothing)
            Dim s As Match = StringType.Match(type)
            Dim a As Match = ArrayType.Match(type)

            If type.Equals("STRUCT", StringComparison.OrdinalIgnoreCase) Then
                l.AlignEven()
                structs.Push(New OpenStruct With {.Prefix = fullName & ".", .Start = l.ByteOffset, .Layout = l})
            ElseIf a.Success Then
                Dim count As Integer = 1
                For Each range As String In a.Groups(1).Value.Split(","c)
                    Dim bounds() As String = range.Split(New String() {".."}, StringSplitOptions.None)
                    count *= CInt(bounds(1).Trim()) - CInt(bounds(0).Trim()) + 1
                Next
                Dim elementType As String = a.Groups(2).Value.Trim()
                l.AlignEven()
                ' An array of a type the driver reads as an array keeps its element count; any other
                ' array (BOOL, CHAR, STRING, STRUCT ...) is read as its bytes.
                Dim typed As Boolean = ArrayElements.Contains(elementType)
                Dim row As VariablesDS.VariablesRow = Nothing
                If emit Then row = table.AddVariablesRow(fullName, area, blockNumber, l.ByteOffset, -1, "ARRAY_" & If(typed, elementType.ToUpperInvariant(), "BYTE"), count, comment)
                If elementType.Equals("STRUCT", StringComparison.OrdinalIgnoreCase) Then
                    structs.Push(New OpenStruct With {.Prefix = fullName & ".", .Start = l.ByteOffset, .Row = row, .Count = count, .Layout = l})
                Else
                    Dim size As Integer = arraySize(elementType, count)
                    If row IsNot Nothing AndAlso Not typed Then row("StringSize") = size
                    l.ByteOffset += size
                    l.AlignEven()
                End If
            ElseIf s.Success Then
                Dim length As Integer = If(s.Groups(3).Success, CInt(s.Groups(3).Value), 254)
                l.AlignEven()
                If emit Then table.AddVariablesRow(fullName, area, blockNumber, l.ByteOffset, -1, type.ToUpperInvariant().Replace(" ", ""), length, comment)
                l.ByteOffset += If(s.Groups(1).Value.Length = 7, 2 * length + 4, length + 2)
            ElseIf SizeOf.ContainsKey(type) Then
                Dim size As Integer = SizeOf(type)
                If size = 0 Then
                    If emit Then table.AddVariablesRow(fullName, area, blockNumber, l.ByteOffset, l.BitOffset, "BOOL", 0, comment)
                    l.BitOffset += 1
                    If l.BitOffset = 8 Then l.CloseBits()
                    Return
                End If
                If size = 1 Then l.CloseBits() Else l.AlignEven()
                If emit Then table.AddVariablesRow(fullName, area, blockNumber, l.ByteOffset, -1, typeName(type), 0, comment)
                l.ByteOffset += size
            Else
                Throw New NotSupportedException("unknown data type " & type)
            End If
        End Sub

        ''' <summary>The long S7 name of a type, as ProtocolDataType spells it after TYPE_.</summary>
        Private Shared Function typeName(type As String) As String
            Select Case type.ToUpperInvariant()
                Case "TOD" : Return "TIME_OF_DAY"
                Case "LTOD" : Return "LTIME_OF_DAY"
                Case "DT" : Return "DATE_AND_TIME"
                Case "LDT" : Return "DATE_AND_LTIME"
                Case Else : Return type.ToUpperInvariant()
            End Select
        End Function

        ''' <summary>Bytes of an array of an elementary or string type; BOOL elements pack into bits.</summary>
        Private Shared Function arraySize(elementType As String, count As Integer) As Integer
            Dim s As Match = StringType.Match(elementType)
            If s.Success Then
                Dim length As Integer = If(s.Groups(3).Success, CInt(s.Groups(3).Value), 254)
                Return count * (If(s.Groups(1).Value.Length = 7, 2 * length + 4, length + 2) + length Mod 2)
            End If
            If Not SizeOf.ContainsKey(elementType) Then Throw New NotSupportedException("unknown data type " & elementType)
            Dim size As Integer = SizeOf(elementType)
            Return If(size = 0, (count + 7) \ 8, count * size)
        End Function

    End Class

End Namespace
