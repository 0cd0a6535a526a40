' Modulo di conversione per coppie Stringa base32  e Array di Byte
Friend Module Base32

    ' Sequenza dei caratteri validi (32 caratteri)
    Private Const VALID_CHARS As String = "0AB1CD2EF3GH4JK5LM6NP7QR8TUV9WXY"

    ' Funzione che converte una stringa di testo in una stringa base32
    ' e aggiunge un byte casuale e il checksum ala fine (quindi le ultime 
    ' due cifre della stringa base32 servono solo alla verifica di integrita'
    Function StrToBase32(ByVal str As String) As String
        ' Verifica la validita' dell'argomento
        If str = String.Empty Then Return String.Empty

        ' Esegue la conversione e la restituisce
        Return BytesToBase32(StringToBytes(str))
    End Function

    ' Funzione che converte con controllo a checksum la stringa base32
    ' in una stringa di testo
    Function Base32ToStr(ByVal Base32Str As String) As String
        ' Ritorna la conversione
        Return BytesToString(Base32ToBytes(Base32Str))
    End Function

    ' Funzione di conversione da Array di Byte a stringa base32
    ' Aggiunge un byte casuale e il checksum ala fine (quindi le ultime 
    ' due cifre della stringa base32 servono solo alla verifica di integrita'
    Public Function BytesToBase32(ByVal bytes() As Byte) As String
        ' Varibiile
        Dim res As String = String.Empty, tmp1 As String = String.Empty, i, tmp2, checksum As Integer

        ' Crea l'array con gli elementi necessare a raggiungere una
        ' lunghezza multipla di 5 (compresi due byte aggiuntivi per indicare
        ' il valore casuale aggiunto al primo più il posto per il checksum)
        Dim bytesArr() As Byte
        ' Rounds the payload plus the random byte and checksum up to a multiple of 5 bytes (40
        ' bits, 8 characters). 16 input bytes give 18, so 20 bytes and 32 characters.
        If ((bytes.Length + 2) Mod 5) <> 0 Then
            ReDim bytesArr(((bytes.Length + 2) \ 5 + 1) * 5 - 1)
        Else
            ReDim bytesArr(bytes.Length + 2 - 1)
        End If

        ' Inizializza il generatore di numeri casuali
        Randomize()

        ' Determina il byte aggiuntivo casuale da inserire all'inizio
        bytesArr(0) = CType(255 * Rnd(), Byte)

        ' Somma il primo byte
        For i = 1 To bytes.Length
            ' Each byte is stored as a running sum modulo 256 on the previous stored byte. Because
            ' the first is random, the same input gives a different code on each call. Decoding
            ' subtracts neighbours.
            bytesArr(i) = (CInt(bytes(i - 1)) + bytesArr(i - 1)) Mod 256
        Next

        ' Aggiunge il riempitivo necessario fino ad ottenere una lunghezza multipla di 5
        For i = bytes.Length + 1 To bytesArr.Length - 2
            ' Padding repeats the last value, so it decodes to zero bytes at the end of the
            ' payload.
            bytesArr(i) = bytesArr(i - 1)
        Next

        ' Calcola il checksum
        For i = 0 To bytesArr.Length - 2
            ' The checksum covers every byte except itself, modulo 256.
            checksum += bytesArr(i)
        Next
        bytesArr(bytesArr.Length - 1) = checksum Mod 256

        ' Esegue la conversione
        For i = 0 To bytesArr.Length - 1
            res = res & Hex(bytesArr(i)).PadLeft(2, "0"c)
        Next

        ' Codifica in base 32
        For i = 0 To (res.Length \ 5) - 1
            ' Each 5 hex digits form a 20-bit group, at most &HFFFFF, written as 4 characters with
            ' the low 5 bits first.
            checksum = CInt("&H" & Mid(res, 1 + i * 5, 5))
            For tmp2 = 1 To 4
                tmp1 = tmp1 & VALID_CHARS.Chars(checksum Mod 32)
                checksum = checksum \ 32
            Next tmp2
        Next

        ' Ritorna
        Return tmp1
    End Function

    ' Funzione che converte la stringa base32 in un array di byte
    Public Function Base32ToBytes(ByVal Base32Str As String) As Byte()
        ' Varibiile
        Dim res As String = String.Empty, tmp1, tmp2 As Integer, arrToDecode() As Byte, arrToGet() As Byte

        ' Esegue il controllo della corretta lunghezza della stringa
        ' (deve essere un multiplo di 8)
        Try
            ' The encoder always yields a multiple of 8 characters. Separators must be removed and
            ' letters must match the table's case.
            If (Base32Str.Length Mod 8) = 0 Then
                ' Converte la stringa da base32 a Esadecimale
                For i = 0 To (Base32Str.Length \ 4) - 1
                    tmp1 = 0
                    For j = 0 To 3
                        ' indice is 1-based, so 0 means a character outside the table and the
                        ' whole code is rejected.
                        tmp2 = indice(Base32Str.Chars(i * 4 + j))
                        If tmp2 <> 0 Then
                            ' Mirrors the encoder: the first character of each group of 4 holds
                            ' the lowest 5 bits.
                            tmp1 = tmp1 + (tmp2 - 1) * CInt(32 ^ j)
                        Else
                            Return Nothing
                        End If
                    Next
                    res &= Hex(tmp1).PadLeft(5, "0"c)
                Next

                ' Creazione array dei dati da controllare
                ReDim arrToDecode(res.Length \ 2 - 1)
                For i = 0 To CInt(res.Length / 2) - 1
                    arrToDecode(i) = "&H" & Mid(res, i * 2 + 1, 2)
                Next

                ' Calcolo e controllo checksum
                tmp1 = 0
                For i = 0 To arrToDecode.Length - 2
                    tmp1 = tmp1 + arrToDecode(i)
                Next
                ' A checksum mismatch gives Nothing. An empty string ends in the Catch, because
                ' the checksum index is then -1, and also gives Nothing.
                If arrToDecode(arrToDecode.Length - 1) = CByte(tmp1 Mod 256) Then

                    ' Creazione array dei dati da tornare (in questo modo viene eliminato anche il byte casuale)
                    ReDim arrToGet(arrToDecode.Length - 3)
                    ' Drops the random first byte and the checksum. Any padding survives as
                    ' trailing zero bytes.
                    For i = 0 To arrToDecode.Length - 3
                        ' Somma e salva i valori
                        arrToGet(i) = (CInt(arrToDecode(i + 1)) - arrToDecode(i) + 256) Mod 256
                    Next
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            ' Ritorna i valori
            Return arrToGet
        Catch ex As Exception
            ' Si e' verificato un errore quindi restituisce Nothing e termina
            Return Nothing
        End Try
    End Function

    ' Funzione che elimina il separatore utilizzato dalla funzione InserisciSeparatore
    Public Function TogliSeparatore(ByVal str As String) As String
        ' Verifica dell'argomento passato
        If str Is Nothing Then
            Return Nothing
        ElseIf str = String.Empty Then
            Return String.Empty
        End If

        Dim SeparatoreLen As Integer = str.Length, stringaSenzaSeparatori As String, lunghezzaSenzaSeparatori As Integer

        ' Verifica se la lunghezza della stringa e' conforme ad una che potrebbe essere 
        ' stata elaborata dalla funzione InserisciSeparatore (deve n * 4 + n - 1
        ' caratteri)
        If (SeparatoreLen + 1) Mod 5 = 0 Then
            ' Calcola la lunghezza in caso di validita'
            lunghezzaSenzaSeparatori = (SeparatoreLen + 1) \ 5 * 4

            ' Elimina il separatore e verifica della lunghezza della stringa
            stringaSenzaSeparatori = String.Join(String.Empty, str.Split("-"c))
            If stringaSenzaSeparatori.Length = lunghezzaSenzaSeparatori Then
                Return stringaSenzaSeparatori
            End If
        End If
        ' Se siamo arrivati fin qui qualcosa non e' andato come avrebbe dovuto e il
        ' consiglio e' di restituire una stringa vuota
        Return String.Empty
    End Function

    ' Funzione che inserisce il separatore nella stringa base32
    ' dopo ogni blocco di 4 cifre
    Public Function InserisciSeparatore(ByVal str As String) As String
        ' Dichiara le variabili
        Dim res As String = String.Empty

        ' Verifica dell'accetabilita' dell'argomento
        If str Is Nothing Then
            Return Nothing
        ElseIf str = String.Empty Then
            Return String.Empty
        ElseIf (str.Length Mod 4) <> 0 Then
            ' "ABCDEFGH" becomes "ABCD-EFGH". Lengths that are not a multiple of 4 give an empty
            ' string.
            Return String.Empty
        End If

        ' Esecuzione dell'inserimento
        For i As Integer = 0 To str.Length \ 4 - 1
            If i <> 0 Then res &= "-"
            res &= Mid(str, i * 4 + 1, 4)
        Next
        Return res
    End Function

    ' Funzione che identifica l'indice di un carattere valido nell'array
    ' dei caratteri validi
    Private Function indice(ByVal c As Char) As Integer
        For I As Integer = 0 To VALID_CHARS.Length - 1
            If c = VALID_CHARS.Chars(I) Then Return I + 1
        Next
        Return 0
    End Function

    ' Funzione di conversione da Array di Byte a stringa
    ' Non esegue alcun controllo, possiede un funzione inversa
    Public Function BytesToString(ByVal bytes As Byte()) As String
        ' Varibiile
        Dim str As String = String.Empty

        ' Verifica che bytes non sia nullo
        If bytes Is Nothing Then Return String.Empty

        ' Codificazione
        For i As Integer = 0 To bytes.Length - 1
            ' Chr and Asc map values above 127 through the system ANSI code page, so the pair
            ' round-trips only within that page.
            str &= Chr(bytes(i))
        Next

        ' Torna il risultato
        Return str
    End Function

    'Funzione di conversione da stringa ad Array di Byte
    ' Non esegue alcun controllo, possiede un funzione inversa
    Public Function StringToBytes(ByVal str As String) As Byte()
        ' Verifica che l'argomento non sia nulla
        If str = String.Empty Then Return Nothing

        ' Variabili
        Dim bytes(str.Length - 1) As Byte

        ' Conversione dei dati da string
        For i As Integer = 0 To str.Length - 1
            bytes(i) = Asc(str.Chars(i))
        Next
        ' Empty text gives Nothing, which is why StrToBase32 returns early on empty input.
        Return bytes
    End Function

End Module
