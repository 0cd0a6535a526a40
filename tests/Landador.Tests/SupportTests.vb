Imports System.IO
Imports Landador.Configurazione
Imports Landador.Extensions
Imports Landador.McLog
Imports Landador.Utils

Public Class SupportTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder, because xUnit creates a new instance per test and calls
    ''' Dispose after each one.
    ''' </summary>
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "SupportTests" & Guid.NewGuid().ToString("N"))

    Public Class ProgettoProva
        Inherits UserSettingsBase
        Public Property Nome As String
        Public Property Valori As New List(Of Integer)
        Public Property Formato As New Landador.Utility.DateTimeFormats
        Public Property Lingua As Landador.Languages
    End Class

    Public Sub New()
        Directory.CreateDirectory(mDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mDir, True)
    End Sub

    <Fact>
    Public Sub SavedSettingsRestoreEqualAndKeepThePreviousFileAsBackup()
        ' The "sub" folder does not exist yet, so Save must create it.
        Dim file As String = Path.Combine(mDir, "sub", "p.xml")
        Dim p As New ProgettoProva With {.Nome = "primo", .Lingua = Landador.Languages.EN}
        p.Valori.AddRange({3, 1, 2})
        p.Formato.Index = 2
        p.Save(file)
        p.Nome = "secondo"
        p.Save()

        Dim r As ProgettoProva = UserSettingsBase.Restore(Of ProgettoProva)(file)
        Assert.Equal("secondo", r.Nome)
        Assert.Equal({3, 1, 2}, r.Valori.ToArray())
        Assert.Equal(2, r.Formato.Index)
        ' Assert.Equal compares enum values, so EN and English share one value.
        Assert.Equal(Landador.Languages.English, r.Lingua)
        Assert.Equal(file, r.File)
        Assert.Equal("primo", UserSettingsBase.Restore(Of ProgettoProva)(file & ".bak").Nome)
    End Sub

    <Fact>
    Public Sub LogLineReachesItsFileAndDisabledKindsDoNot()
        Dim file As String = Path.Combine(mDir, "l.log")
        Dim lg As New Log("prova")
        lg.Impostazioni = New ImpostazioniLog With {.FileNome = file}
        lg.WriteError("connessione persa", True)
        lg.WriteDati("=> 03-00", True)
        ' Disposing the log before reading makes sure every line has reached the file.
        lg.Dispose()

        Dim righe() As String = IO.File.ReadAllLines(file)
        Assert.Single(righe)
        Assert.EndsWith("connessione persa", righe(0))
    End Sub

    <Fact>
    Public Sub LogRotatesPastTheMaximumSize()
        Dim file As String = Path.Combine(mDir, "r.log")
        Dim lg As New Log("prova")
        ' A hundred lines of about 48 characters go well past 1 KB. The asserts show that with
        ' FileNumero 2 only the current file and ".1" remain, and the newest line is in the
        ' current file.
        lg.Impostazioni = New ImpostazioniLog With {.FileNome = file, .FileMaxKB = 1, .FileNumero = 2}
        For i As Integer = 1 To 100
            lg.WriteInfo("riga " & i & New String("x"c, 40), True)
        Next
        lg.Dispose()

        Assert.True(IO.File.Exists(file & ".1"))
        Assert.False(IO.File.Exists(file & ".2"))
        Assert.Contains("riga 100x", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub ConverterByteOrderAndHexRoundTrip()
        ' Big-endian wire fields are passed low byte first; 32-bit values high word first.
        Assert.Equal(&H1234US, Converter.Bytes_To_UShort(&H34, &H12))
        Assert.Equal(CShort(-2), Converter.Bytes_To_Short(&HFE, &HFF))
        ' The high word comes first: 1 and 8 give 0x00010008.
        Assert.Equal(&H10008, Converter.UShorts_To_Integer(&H1US, &H8US))
        Assert.Equal(New Byte() {&HA, &HFF, 0}, Converter.HexStringToBytes(Converter.BytesToHexString({&HA, &HFF, 0})))
        ' Nothing makes the round trip as Nothing rather than as an empty array.
        Assert.Null(Converter.HexStringToBytes(Converter.BytesToHexString(Nothing)))
        Assert.True(Converter.GetBit(&H80, 7))
    End Sub

    <Fact>
    Public Sub ByteExtensionsChangeTheVariableAndKeepTheBits()
        Dim tsap As UShort = &H102US
        ' The extension changes the variable itself: 0x0102 becomes 0x2202, then 0x2203 after
        ' SetLoByte.
        tsap.SetHiByte(&H22)
        tsap.SetLoByte(&H3)
        Assert.Equal(&H2203US, tsap)
        Assert.Equal(CByte(&H22), tsap.HiByte)
        ' The conversions keep the bit pattern: 0xFF becomes -1, and -128 becomes 0x80.
        Assert.Equal(CSByte(-1), CByte(&HFF).ToSByte)
        Assert.Equal(CByte(&H80), CSByte(-128).ToByte)
        Assert.Equal(&H1US, Extensions.Extensions.HiUShort(&H10008))
    End Sub

End Class
