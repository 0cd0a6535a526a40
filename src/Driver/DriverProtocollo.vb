' Translates between text and the values the driver works with. S7-style address expressions
' become Variabile objects, TIME and LTIME literals convert to and from millisecond and nanosecond
' counts, and S5TIME words convert to and from milliseconds. GetVarFromString is the entry point
' for addresses: it strips an optional array length, splits off the address, data type and refresh
' time, and hands them to getAddressFromString and then getDatatypeFromString, in that order
' because the address supplies the default type name. Area prefixes come from
' ProtocolAreaToString, so parsing and formatting use the same letters. The module holds only
' constants and keeps no state between calls.
Option Explicit On
Option Strict On

Imports Landador.Utils


Namespace Driver
Module DriverProtocollo
    ''' <summary>
    ''' Range of data block numbers; getAddressFromString also uses DBMax as the highest byte
    ''' address it accepts in any area.
    ''' </summary>
    Public Const DBMin As Integer = 1       'Data Block Min
    Public Const DBMax As Integer = 65535   'Data Block max

    ''' <summary>
    ''' Gives the area prefix used in address text; getAddressFromString matches input against these
    ''' same strings, so changing a letter here changes which addresses parse.
    ''' </summary>
    Public Function ProtocolAreaToString(ByVal val As ProtocolArea, ByVal tipo As CpuTypes) As String
        Select Case val
            Case ProtocolArea.DataBlock
                ' S7_200 and Logo name the data block area with a single letter and carry no block
                ' number, so the parser strips one character for them instead of two.
                If tipo = CpuTypes.S7_200 OrElse tipo = CpuTypes.Logo Then
                    Return "V"
                Else
                    Return "DB"
                End If
            Case ProtocolArea.Input
                Return "E"
            Case ProtocolArea.Output
                Return "A"
            Case ProtocolArea.Merker
                Return "M"
            Case ProtocolArea.Counter
                Return "Z"
            Case ProtocolArea.Timer
                Return "T"
            ' Counter, Timer and any other area fall back to the M prefix.
            Case Else
                Return "M"
        End Select
    End Function

    ''' <summary>
    ''' Returns the size letter for a data type: X for a bit, B for one-byte types including
    ''' characters and strings, W for 16-bit, D for 32-bit and L for 64-bit types; array types take
    ''' the letter of their element.
    ''' </summary>
    Public Function ProtocolDataTypeToString(ByVal val As ProtocolDataType) As String
        Select Case val
            Case ProtocolDataType.TYPE_BOOL
                Return "X"
            Case ProtocolDataType.TYPE_BYTE, ProtocolDataType.TYPE_CHAR, ProtocolDataType.TYPE_STRING, ProtocolDataType.TYPE_ARRAY_BYTE, ProtocolDataType.TYPE_SINT, ProtocolDataType.TYPE_USINT, _
            ProtocolDataType.TYPE_WCHAR, ProtocolDataType.TYPE_WSTRING, ProtocolDataType.TYPE_ARRAY_SINT, ProtocolDataType.TYPE_ARRAY_USINT
                Return "B"
            Case ProtocolDataType.TYPE_INT, ProtocolDataType.TYPE_WORD, ProtocolDataType.TYPE_S5TIME, ProtocolDataType.TYPE_BCD, ProtocolDataType.TYPE_DATE, ProtocolDataType.TYPE_ARRAY_INT, ProtocolDataType.TYPE_ARRAY_WORD, ProtocolDataType.TYPE_UINT, ProtocolDataType.TYPE_ARRAY_UINT
                Return "W"
            Case ProtocolDataType.TYPE_DINT, ProtocolDataType.TYPE_DWORD, ProtocolDataType.TYPE_REAL, ProtocolDataType.TYPE_TIME, ProtocolDataType.TYPE_ARRAY_DINT, ProtocolDataType.TYPE_ARRAY_DWORD, ProtocolDataType.TYPE_ARRAY_REAL, ProtocolDataType.TYPE_UDINT, ProtocolDataType.TYPE_ARRAY_UDINT
                Return "D"
            Case ProtocolDataType.TYPE_LINT, ProtocolDataType.TYPE_LWORD, ProtocolDataType.TYPE_ULINT, ProtocolDataType.TYPE_LREAL, ProtocolDataType.TYPE_LTIME, ProtocolDataType.TYPE_ARRAY_LINT, ProtocolDataType.TYPE_ARRAY_LWORD, ProtocolDataType.TYPE_ARRAY_ULINT, ProtocolDataType.TYPE_ARRAY_LREAL
                Return "L"

            ' Types not listed are treated as byte-sized.
            Case Else
                Return "B"
        End Select
    End Function


    ''' <summary> Converte una valore in ms in una stringa per S7 </summary>
    Public Function TIME_To_String(ByVal ms As Integer) As String
        ' Peels units off from smallest to largest with Mod and integer division, dropping every
        ' unit that is zero. Example: 3723004 gives 4ms, then 3723 gives 3s, 62 gives 2m and 1
        ' gives 1h, producing T#1h2m3s4ms.
        Dim sGiorni, sOre, sMinuti, sSecondi, sMillisecondi, sTime, sNeg As String
        Dim bNonScrivere As Boolean
        Dim iTemp As Integer

        sGiorni = String.Empty
        sOre = String.Empty
        sMinuti = String.Empty
        sSecondi = String.Empty
        sMillisecondi = String.Empty
        sNeg = String.Empty
        sTime = String.Empty

        bNonScrivere = True
        ' The sign is emitted once after T#, and the magnitude is formatted as a positive value.
        If ms < 0 Then
            sNeg = "-"
            ms = -ms
        End If

        'Millisecondi
        iTemp = ms Mod 1000
        If iTemp <> 0 Then
            sMillisecondi = iTemp.ToString() + "ms"
            bNonScrivere = False
        End If
        ' Integer division carries what is left up to the next unit; the same Mod-then-divide pair
        ' repeats for seconds, minutes and hours.
        ms \= 1000

        'Secondi
        iTemp = ms Mod 60
        If iTemp <> 0 Then
            sSecondi = iTemp.ToString() + "s"
            bNonScrivere = False
        End If
        ms \= 60

        'Minuti
        iTemp = ms Mod 60
        If iTemp <> 0 Then
            sMinuti = iTemp.ToString() + "m"
            bNonScrivere = False
        End If
        ms \= 60

        'Ore
        iTemp = ms Mod 24
        If iTemp <> 0 Then
            sOre = iTemp.ToString() + "h"
            bNonScrivere = False
        End If
        ms \= 24

        'Giorni
        If ms <> 0 Then
            ' Days are not wrapped, so whatever remains after hours is written in full.
            sGiorni = ms.ToString() + "d"
            bNonScrivere = False
        End If

        ' Every unit was zero, so the value was 0 and T#0ms is produced rather than a bare T#.
        If bNonScrivere = True Then
            sMillisecondi = "0ms"
        End If

        ' Units appear from largest to smallest, the order String_To_TIME expects when it consumes
        ' them.
        sTime = "T#" + sNeg + sGiorni + sOre + sMinuti + sSecondi + sMillisecondi
        Return sTime
    End Function

    ''' <summary> Converte una stringa S7 in ms </summary>
    Public Function String_To_TIME(ByVal sTime As String) As Integer
        ' Parses text such as T#-1h2m3s4ms by searching for each unit letter in turn and consuming
        ' the number in front of it. Units may be omitted, but they must appear in the order days,
        ' hours, minutes, seconds, milliseconds. Every failure throws an Exception carrying the
        ' original text.
        Dim Errore As String
        Dim bIsNeg As Boolean
        Dim indexPos As Integer
        Dim iMS_Days, iMS_Hours, iMS_Minutes, iMS_Seconds As Integer, iMS_Milliseconds As Integer

        Errore = "Bad TIME format: <" & sTime & ">!"
        ' Lower-casing makes T# and the unit letters case-insensitive, and trimming ignores
        ' surrounding spaces.
        Dim s As String = sTime.ToLower().Trim()
        If s.StartsWith("t#") = False Then
            Throw New System.Exception(Errore)
        End If
        s = s.Substring(2)

        'Controllo se è negativo
        If s.Length = 0 Then Throw New System.Exception(Errore)
        ' Only a single leading minus is recognised; what follows must still be non-empty.
        If s(0) = "-"c Then
            bIsNeg = True
            s = s.Substring(1)
        End If

        If s.Length = 0 Then Throw New System.Exception(Errore)

        ' Milliseconds are marked in upper case so the later case-sensitive searches for m and s
        ' cannot match inside ms. Example: 5m20ms becomes 5m20MS, so the minute search finds only
        ' the first m.
        s = s.Replace("ms", "MS") 'Piccola modifica per le Millisecondi

        'Cerco i Giorni
        indexPos = s.IndexOf("d")
        If indexPos >= 0 Then
            ' Days are accepted from 0 to 24, hours up to 23, minutes and seconds up to 59 and
            ' milliseconds up to 999. An empty or non-numeric prefix before the letter fails
            ' TryParse and throws.
            If Not Integer.TryParse(s.Substring(0, indexPos), iMS_Days) OrElse iMS_Days < 0 OrElse iMS_Days > 24 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco le Ore
        indexPos = s.IndexOf("h")
        If indexPos >= 0 Then
            If Not Integer.TryParse(s.Substring(0, indexPos), iMS_Hours) OrElse iMS_Hours < 0 OrElse iMS_Hours > 23 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco i Minuti
        indexPos = s.IndexOf("m")
        If indexPos >= 0 Then
            If Not Integer.TryParse(s.Substring(0, indexPos), iMS_Minutes) OrElse iMS_Minutes < 0 OrElse iMS_Minutes > 59 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco i Secondi
        indexPos = s.IndexOf("s")
        If indexPos >= 0 Then
            If Not Integer.TryParse(s.Substring(0, indexPos), iMS_Seconds) OrElse iMS_Seconds < 0 OrElse iMS_Seconds > 59 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco i Millisecondi
        indexPos = s.IndexOf("MS")
        If indexPos >= 0 Then
            If Not Integer.TryParse(s.Substring(0, indexPos), iMS_Milliseconds) OrElse iMS_Milliseconds < 0 OrElse iMS_Milliseconds > 999 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 2)
        End If

        ' Any characters not consumed by a unit, such as a trailing number with no unit letter,
        ' make the text invalid.
        If s.Length > 0 Then Throw New System.Exception(Errore) 'La conversione è andata male

        Dim ms As Long
        ' Days and hours use Long multipliers because 24 days is already 2073600000 ms, near the
        ' Integer limit. Example: T#1h2m3s gives 3600000 + 120000 + 3000 = 3723000.
        ms = iMS_Days * 1000L * 60 * 60 * 24 + iMS_Hours * 1000L * 60 * 60 + iMS_Minutes * 1000 * 60 + iMS_Seconds * 1000 + iMS_Milliseconds
        ' The sum can still pass Integer.MaxValue, for example with 24d23h at 2156400000 ms, and
        ' then it throws instead of wrapping.
        If ms > Integer.MaxValue Then Throw New System.Exception(Errore)

        If bIsNeg = True Then
            ms = -ms
        End If
        ' The sign is applied after the range check, so the negative range mirrors the positive
        ' one.
        Return CInt(ms)
    End Function

    ''' <summary> Converte una valore in ns in una stringa LTIME per S7 </summary>
    Public Function LTIME_To_String(ByVal ns As Long) As String
        ' The value is in nanoseconds: three steps of 1000 give
        ' ns, us and ms before seconds. Example: 1500 gives "T#1us500ns", and 0 gives "T#0ms".
        Dim sGiorni, sOre, sMinuti, sSecondi, sMillisecondi, sMicrosecondi, sNanosecondi, sTime, sNeg As String
        Dim bNonScrivere As Boolean
        Dim iTemp As Long

        sGiorni = String.Empty
        sOre = String.Empty
        sMinuti = String.Empty
        sSecondi = String.Empty
        sMillisecondi = String.Empty
        sMicrosecondi = String.Empty
        sNanosecondi = String.Empty
        sNeg = String.Empty
        sTime = String.Empty

        bNonScrivere = True
        ' As in TIME_To_String, the magnitude is formatted and the minus sign goes right after T#.
        If ns < 0 Then
            sNeg = "-"
            ns = -ns
        End If


        'Nanosecondi
        iTemp = ns Mod 1000
        If iTemp <> 0 Then
            sNanosecondi = iTemp.ToString() + "ns"
            bNonScrivere = False
        End If
        ns \= 1000

        'Microsecondi
        iTemp = ns Mod 1000
        If iTemp <> 0 Then
            sMicrosecondi = iTemp.ToString() + "us"
            bNonScrivere = False
        End If
        ns \= 1000

        'Millisecondi
        iTemp = ns Mod 1000
        If iTemp <> 0 Then
            sMillisecondi = iTemp.ToString() + "ms"
            bNonScrivere = False
        End If
        ns \= 1000

        'Secondi
        iTemp = ns Mod 60
        If iTemp <> 0 Then
            sSecondi = iTemp.ToString() + "s"
            bNonScrivere = False
        End If
        ns \= 60

        'Minuti
        iTemp = ns Mod 60
        If iTemp <> 0 Then
            sMinuti = iTemp.ToString() + "m"
            bNonScrivere = False
        End If
        ns \= 60

        'Ore
        iTemp = ns Mod 24
        If iTemp <> 0 Then
            sOre = iTemp.ToString() + "h"
            bNonScrivere = False
        End If
        ns \= 24

        'Giorni
        If ns <> 0 Then
            sGiorni = ns.ToString() + "d"
            bNonScrivere = False
        End If

        If bNonScrivere = True Then
            sMillisecondi = "0ms"
        End If

        ' Units run from days down to nanoseconds, matching the order in which String_To_LTIME
        ' consumes them.
        sTime = "T#" + sNeg + sGiorni + sOre + sMinuti + sSecondi + sMillisecondi + sMicrosecondi + sNanosecondi
        Return sTime
    End Function

    ''' <summary> Converte una stringa LTIME S7 in ns </summary>
    Public Function String_To_LTIME(ByVal sTime As String) As Long
        ' Uses the same parsing scheme as String_To_TIME, extended with microseconds and
        ' nanoseconds after milliseconds, and returns the result in nanoseconds as a Long. The
        ' unit ranges are the same, with 0 to 999 for each sub-second unit.
        Dim Errore As String
        Dim bIsNeg As Boolean
        Dim indexPos As Integer
        Dim lNS_Days As Long
        Dim lNS_Hours As Long
        Dim lNS_Minutes As Long, lNS_Seconds As Long, lNS_Milliseconds As Long, lNS_Microseconds As Long, lNS_Nanoseconds As Long

        Errore = "Bad LTIME format: <" & sTime & ">!"
        Dim s As String = sTime.ToLower().Trim()
        If s.StartsWith("t#") = False Then
            Throw New System.Exception(Errore)
        End If
        s = s.Substring(2)

        'Controllo se è negativo
        If s.Length = 0 Then Throw New System.Exception(Errore)
        If s(0) = "-"c Then
            bIsNeg = True
            s = s.Substring(1)
        End If

        If s.Length = 0 Then Throw New System.Exception(Errore)

        s = s.Replace("ms", "MS") 'Piccola modifica per le Millisecondi
        ' Microseconds and nanoseconds are upper-cased too, so the seconds search for s cannot hit
        ' the s inside us or ns.
        s = s.Replace("us", "US").Replace("ns", "NS")

        'Cerco i Giorni
        indexPos = s.IndexOf("d")
        If indexPos >= 0 Then
            ' The days limit of 0 to 24 matches the one in String_To_TIME.
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Days) OrElse lNS_Days < 0 OrElse lNS_Days > 24 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco le Ore
        indexPos = s.IndexOf("h")
        If indexPos >= 0 Then
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Hours) OrElse lNS_Hours < 0 OrElse lNS_Hours > 23 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco i Minuti
        indexPos = s.IndexOf("m")
        If indexPos >= 0 Then
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Minutes) OrElse lNS_Minutes < 0 OrElse lNS_Minutes > 59 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If


        'Cerco i Secondi
        indexPos = s.IndexOf("s")
        If indexPos >= 0 Then
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Seconds) OrElse lNS_Seconds < 0 OrElse lNS_Seconds > 59 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 1)
        End If

        'Cerco i Millisecondi
        indexPos = s.IndexOf("MS")
        If indexPos >= 0 Then
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Milliseconds) OrElse lNS_Milliseconds < 0 OrElse lNS_Milliseconds > 999 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 2)
        End If

        'Cerco i Microsecondi
        indexPos = s.IndexOf("US")
        If indexPos >= 0 Then
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Microseconds) OrElse lNS_Microseconds < 0 OrElse lNS_Microseconds > 999 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 2)
        End If

        'Cerco i Nanosecondi
        indexPos = s.IndexOf("NS")
        If indexPos >= 0 Then
            If Not Long.TryParse(s.Substring(0, indexPos), lNS_Nanoseconds) OrElse lNS_Nanoseconds < 0 OrElse lNS_Nanoseconds > 999 Then Throw New System.Exception(Errore)
            s = s.Substring(indexPos + 2)
        End If

        If s.Length > 0 Then Throw New System.Exception(Errore) 'La conversione è andata male

        Dim ns As Long
        ' Each unit is folded into the next smaller one, ending in nanoseconds. Example: T#1s500ms
        ' gives (1*1000 + 500)*1000*1000 = 1500000000 ns.
        ns = (((((lNS_Days * 24 + lNS_Hours) * 60 + lNS_Minutes) * 60 + lNS_Seconds) * 1000 + lNS_Milliseconds) * 1000 + lNS_Microseconds) * 1000 + lNS_Nanoseconds

        If bIsNeg = True Then
            ns = -ns
        End If
        Return ns
    End Function

    ''' <summary>
    ''' Decodes an S5TIME word. Bits 12 and 13 select a time base, and the lower 12 bits hold the
    ''' count, which DriverCommon.BCD2Integer converts before it is scaled to milliseconds.
    ''' </summary>
    Function S5Time_To_Millisecons(ByVal v As UInt16) As Integer
        Dim mul As Integer
        Dim bcdval As Integer
        Dim moltiplicatore As Double

        mul = v And &H3000

        moltiplicatore = 1
        ' Time bases in seconds: code 0 is 0.01, 1 is 0.1, 2 is 1 and 3 is 10. Example: base code
        ' 1 with a count of 25 gives 25 * 0.1 * 1000 = 2500 ms.
        Select Case mul
            Case 0
                moltiplicatore = 0.01
            Case &H1000
                moltiplicatore = 0.1
            Case &H2000
                moltiplicatore = 1
            Case &H3000
                moltiplicatore = 10
        End Select
        ' Clearing the top four bits leaves only the count digits for the BCD conversion.
        v = CUShort(v And &HFFF)

        bcdval = DriverCommon.BCD2Integer(Landador.Extensions.Extensions.LoByte(v), Landador.Extensions.Extensions.HiByte(v))
        Return CInt(bcdval * moltiplicatore * 1000)
    End Function

    ''' <summary>
    ''' Encodes milliseconds as an S5TIME word, choosing the finest time base whose count still fits
    ''' in three decimal digits (at most 999).
    ''' </summary>
    Function Millisecons_To_S5Time(ByVal v As Integer) As UInt16
        Dim mul As UInt16
        Dim bcdval() As Byte

        ' 9990000 ms is 999 counts of the 10 s base, the largest value that can be encoded.
        If v > 9990000 OrElse v < 0 Then Throw New Exception("Valore non validi: da 0 a 9990000 ms.")

        ' Each threshold is 999 counts of the next finer base. Integer division truncates, so
        ' precision below the chosen base is lost. Example: 150000 ms exceeds 99900, so the 1 s
        ' base is used and the count is 150.
        If v > 999000 Then
            mul = &H3000
            v \= 10000
        ElseIf v > 99900 Then
            mul = &H2000
            v \= 1000
        ElseIf v > 9990 Then
            mul = &H1000
            v \= 100
        Else
            mul = 0
            v \= 10
        End If

        ' The count is turned into BCD bytes and combined into a word, and then the time base bits
        ' are OR'd into bits 12 and 13.
        bcdval = DriverCommon.Integer2BCD(v)
        Return Landador.Utils.Converter.Bytes_To_UShort(bcdval(0), bcdval(1)) Or mul

    End Function

    ''' <summary>
    ''' Builds a Variabile from an expression of the form address[length]:type,refresh, where every
    ''' part except the address is optional. On success err is set to empty and the variable is
    ''' returned; on any failure err gets the message built in str and Nothing is returned. Example:
    ''' DB10.DBW4[5]:INT,500 gives data block 10, address 4, length 5 and type TYPE_ARRAY_INT, with
    ''' a refresh time of 500 if that lies within the Variabile limits.
    ''' </summary>
    Public Function GetVarFromString(ByVal cpuType As CpuTypes, ByVal s As String, ByRef err As String) As Variabile
        Dim var As New Variabile
        Dim area As ProtocolArea
        Dim dataBlock As UInt16
        Dim address, bit As Integer
        Dim lenght As Integer = 0
        Dim bErr As Boolean
        Dim datatype As ProtocolDataType

        ' Error messages are appended to this prefix, so err always names the expression that
        ' failed.
        Dim str As String = "S7 Expression: " & s & " - "
        datatype = ProtocolDataType.TYPE_BOOL
        bErr = False
        var.Name = s
        ' These defaults are applied before parsing; RefreshTime stays 1000 unless a valid refresh
        ' part is given.
        var.RefreshTime = 1000
        var.Attivo = True
        var.Dynamic = True

        ' Upper-casing lets area, size and type names be written in any case, while var.Name keeps
        ' the original spelling.
        s = s.ToUpper
        Dim indexPos As Integer
        indexPos = s.IndexOf("[")
        Dim endIndexPos As Integer
        endIndexPos = s.IndexOf("]")
        'Dimensione array
        If indexPos = -1 AndAlso endIndexPos = -1 Then
            ' Without brackets lenght stays 0, which getDatatypeFromString reads as a scalar type.
            var.Length = 1
        ElseIf indexPos > 0 AndAlso endIndexPos > indexPos Then
            Dim s1 As String
            ' The bracket content is the element count, from 1 to 1000. The brackets are then cut
            ' out of s wherever they appear, so they may follow either the address or the type.
            s1 = s.Substring(indexPos + 1, endIndexPos - indexPos - 1)
            If Integer.TryParse(s1, lenght) Then
                If lenght < 1 OrElse lenght > 1000 Then
                    'Errore nella dimensione della variabile
                    str &= "Bad Array Lenght"
                    bErr = True
                Else
                    var.Length = lenght
                    s = s.Substring(0, indexPos) & s.Substring(endIndexPos + 1)
                End If
            Else
                'Errore nella dimensione della variabile
                str &= "Bad Array Lenght"
                bErr = True
            End If
        Else
            'Errore nella dimensione della variabile
            str &= "Bad Array Lenght"
            ' Only one bracket, a bracket at the very start, or ] before [ is rejected here.
            bErr = True
        End If

        If bErr = False Then
            Dim parti() As String
            Dim sIndirizzo As String = String.Empty
            Dim sTypeAndLenght As String = String.Empty
            Dim sRefreshTime As String = String.Empty
            ' A colon separates the address from the type, and a comma after either one introduces
            ' the refresh time. More than one of either separator is an error.
            parti = s.Split(":"c)
            If parti.Length = 1 Then
                parti = s.Split(","c)
                If parti.Length = 1 Then
                    sIndirizzo = parti(0)
                ElseIf parti.Length = 2 Then
                    sIndirizzo = parti(0)
                    sRefreshTime = parti(1)
                Else
                    str &= "Too many <<,>>"
                    bErr = True
                End If
            ElseIf parti.Length = 2 Then
                sIndirizzo = parti(0)
                sTypeAndLenght = parti(1)
                parti = sTypeAndLenght.Split(","c)
                If parti.Length = 1 Then
                    'ok
                ElseIf parti.Length = 2 Then
                    sTypeAndLenght = parti(0)
                    sRefreshTime = parti(1)
                Else
                    str &= "Too many <<,>>"
                    bErr = True
                End If
            Else
                str &= "Too many <<:>>"
                bErr = True
            End If

            If bErr = False Then
                ' The address also yields a default data type from its size letter, which is used
                ' below when no type is given.
                If Not getAddressFromString(cpuType, sIndirizzo, area, dataBlock, address, bit, datatype) Then
                    'Errore nell'indirizzo
                    str &= "Bad Address: " & sIndirizzo
                    bErr = True
                Else
                    ' The area enum is stored as its byte value.
                    var.Tipo = CByte(area)
                    var.DataBlock = dataBlock
                    var.Indirizzo = address
                    var.Bit = bit

                    If String.IsNullOrEmpty(sTypeAndLenght) Then
                        ' With no explicit type, the name is rebuilt from the address type, so
                        ' TYPE_WORD becomes WORD and DB1.DBW0[3] becomes an array of WORD.
                        sTypeAndLenght = datatype.ToString().Replace("TYPE_", String.Empty)
                    End If

                    If bErr = False Then
                        ' lenght is passed so that the type name picks its scalar or array
                        ' variant; a bit address with brackets therefore fails, because BOOL
                        ' refuses a length.
                        If Not getDatatypeFromString(sTypeAndLenght, lenght, datatype) Then
                            'Errore nel datatype della variabile
                            str &= "Bad Datatype: " & sTypeAndLenght
                            If lenght > 0 Then str &= "[" & lenght & "]"
                            bErr = True
                        Else
                            var.TipoDati = CInt(datatype)

                            If Not String.IsNullOrEmpty(sRefreshTime) Then
                                Dim refreshTime As Integer = 1000
                                ' A refresh part that does not parse, or lies outside
                                ' RefreshTimeMin to RefreshTimeMax, is not treated as an error;
                                ' the default of 1000 is kept.
                                If Integer.TryParse(sRefreshTime, refreshTime) AndAlso refreshTime >= Variabile.RefreshTimeMin AndAlso refreshTime <= Variabile.RefreshTimeMax Then
                                    var.RefreshTime = refreshTime
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If bErr Then
            err = str
            Return Nothing
        End If

        err = String.Empty
        Return var
    End Function

    ''' <summary>
    ''' Parses an address such as E0.1, MW10, DB5.DBX2.3 or, for S7_200 and Logo, VB10. It fills the
    ''' ByRef outputs and returns False on any malformed part. Example: DB5.DBX2.3 leaves 5.DBX2.3
    ''' after the prefix, reads block 5, drops the X, and splits 2.3 into address 2 and bit 3 with
    ''' type TYPE_BOOL.
    ''' </summary>
    Private Function getAddressFromString(ByVal cpuType As CpuTypes, ByVal s As String, ByRef area As ProtocolArea, ByRef dataBlock As UInt16, ByRef address As Integer, _
                                          ByRef bit As Integer, ByRef datatype As ProtocolDataType) As Boolean
        Dim i As Integer
        Dim parti() As String

        s = s.ToUpper()
        dataBlock = 0
        bit = 0

        'ok provo a determinare il ProtocolArea
        If (s.Length > 2) Then
            ' Prefixes are tried in the order input, output, merker, data block. Only these four
            ' areas are recognised, so counter and timer addresses return False.
            If s.StartsWith(ProtocolAreaToString(ProtocolArea.Input, cpuType)) Then
                s = s.Substring(1)
                area = ProtocolArea.Input
            ElseIf s.StartsWith(ProtocolAreaToString(ProtocolArea.Output, cpuType)) Then

                s = s.Substring(1)
                area = ProtocolArea.Output
            ElseIf s.StartsWith(ProtocolAreaToString(ProtocolArea.Merker, cpuType)) Then
                s = s.Substring(1)
                area = ProtocolArea.Merker
            ElseIf s.StartsWith(ProtocolAreaToString(ProtocolArea.DataBlock, cpuType)) Then
                If cpuType = CpuTypes.S7_200 OrElse cpuType = CpuTypes.Logo Then
                    s = s.Substring(1)
                Else
                    s = s.Substring(2)
                End If
                area = ProtocolArea.DataBlock
            Else
                Return False
            End If

            ' Only other CPU types carry a block number, written as n.DB before the size letter;
            ' for S7_200 and Logo dataBlock stays 0.
            If cpuType <> CpuTypes.S7_200 AndAlso cpuType <> CpuTypes.Logo Then
                If area = ProtocolArea.DataBlock Then
                    i = s.IndexOf(".DB")
                    ' A missing .DB, or one with no number in front of it, fails; the number must
                    ' also fit in a UInt16.
                    If i = -1 OrElse i = 0 Then Return False

                    If UInt16.TryParse(s.Substring(0, i), dataBlock) Then
                        s = s.Substring(i + 3)
                        ' The X before a bit address is optional, so DB5.DB2.3 parses like
                        ' DB5.DBX2.3.
                        If s.Length > 0 AndAlso s(0) = "X"c Then s = s.Substring(1)
                    Else
                        Return False
                    End If
                End If
            End If

            If s.Length = 0 Then Return False
            ' B, W and D mark byte, word and double word access at a byte address with no bit
            ' part; anything else must be written as byte.bit.
            If s(0) = "B"c OrElse s(0) = "W"c OrElse s(0) = "D"c Then
                If s(0) = "B"c Then
                    datatype = ProtocolDataType.TYPE_BYTE
                ElseIf s(0) = "W"c Then
                    datatype = ProtocolDataType.TYPE_WORD
                Else
                    datatype = ProtocolDataType.TYPE_DWORD
                End If
                s = s.Substring(1)
                If Integer.TryParse(s, address) Then
                    ' Byte addresses are limited to the range 0 to DBMax.
                    If address < 0 OrElse address > DBMax Then Return False
                Else
                    Return False
                End If
            Else
                datatype = ProtocolDataType.TYPE_BOOL
                parti = s.Split("."c)
                ' Exactly one dot is required, so a bare byte number without a size letter fails.
                If parti.Length <> 2 Then Return False

                If Integer.TryParse(parti(0), address) Then
                    If address < 0 OrElse address > DBMax Then Return False
                Else
                    Return False
                End If

                If Integer.TryParse(parti(1), bit) Then
                    ' Bit numbers run from 0 to 7 within the byte.
                    If bit < 0 OrElse bit > 7 Then Return False
                Else
                    Return False
                End If
            End If
        Else
            ' Addresses of two characters or fewer are rejected before any prefix check.
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Maps a type name to a ProtocolDataType, using lenght to choose the form: 0 gives the scalar
    ''' type and a positive length gives the array type. BOOL, TIME, LTIME, CHAR and WCHAR exist
    ''' only as scalars, while STRING and WSTRING require a length. When the function returns False,
    ''' datatype is left unchanged.
    ''' </summary>
    Private Function getDatatypeFromString(ByVal s As String, ByVal lenght As Integer, ByRef datatype As ProtocolDataType) As Boolean
        s = s.ToUpper()
        Select Case s
            Case "BOOL"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_BOOL
                Else
                    Return False
                End If
            Case "BYTE"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_BYTE
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_BYTE
                End If
            Case "SINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_SINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_SINT
                End If
            Case "USINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_USINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_USINT
                End If
            Case "INT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_INT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_INT
                End If
            Case "UINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_UINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_UINT
                End If
            Case "WORD"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_WORD
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_WORD
                End If
            Case "DINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_DINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_DINT
                End If
            Case "DWORD"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_DWORD
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_DWORD
                End If
            Case "UDINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_UDINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_UDINT
                End If
            Case "LINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_LINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_LINT
                End If
            Case "ULINT"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_ULINT
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_ULINT
                End If
            Case "LWORD"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_LWORD
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_LWORD
                End If
            Case "REAL"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_REAL
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_REAL
                End If
            Case "LREAL"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_LREAL
                Else
                    datatype = ProtocolDataType.TYPE_ARRAY_LREAL
                End If
            Case "TIME"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_TIME
                Else
                    Return False
                End If
            Case "LTIME"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_LTIME
                Else
                    Return False
                End If
            Case "CHAR"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_CHAR
                Else
                    Return False
                End If
            Case "WCHAR"
                If lenght = 0 Then
                    datatype = ProtocolDataType.TYPE_WCHAR
                Else
                    Return False
                End If
            Case "STRING"
                ' A string type has no scalar form, so the bracket length is required.
                If lenght > 0 Then
                    datatype = ProtocolDataType.TYPE_STRING
                Else
                    Return False
                End If
            Case "WSTRING"
                If lenght > 0 Then
                    datatype = ProtocolDataType.TYPE_WSTRING
                Else
                    Return False
                End If
            ' Unknown names fail; names are compared after upper-casing.
            Case Else
                Return False
        End Select

        Return True
    End Function
End Module
End Namespace
