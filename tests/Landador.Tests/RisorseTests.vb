Imports System.Globalization
Imports System.Threading
Imports Landador.Driver
Imports Landador.Risorse

Public Class RisorseTests

    <Fact>
    Public Sub LoadReadsTheTablesTheDriverAndFormsLookUp()
        Dim c As New Configuration()
        c.Load()
        c.Load()   ' a second load replaces the rows instead of adding to them

        ' A TipoDati row by its 3-part key, with its area and data type parents.
        Dim r = c.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(ProtocolDataType.TYPE_BOOL, ProtocolArea.Merker, CpuTypes.S7_300_400)
        Assert.True(r.Bit)
        Assert.Equal("M", r.ElencoAreaRow.Nome)
        Assert.Equal("BOOL", r.ElencoTipoDatiRow.Nome)
        Assert.Equal(65535, r.MaxAddress)
        ' A type the PLC family does not offer in the area has no row (CheckVariables drops it).
        Assert.Null(c.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(ProtocolDataType.TYPE_LREAL, ProtocolArea.DataBlock, CpuTypes.S7_300_400))
        Assert.NotNull(c.Definition.TipoDati.FindByIDTipoDatiIDAreaIDTipoPLC(ProtocolDataType.TYPE_LREAL, ProtocolArea.DataBlock, CpuTypes.S7_1200))

        ' The S7-200 filter (area and PLC type in one expression) returns only that area's rows.
        Dim v = c.TipoDatiFindByIDTipoPLCIDTipoArea(CpuTypes.S7_200, ProtocolArea.DataBlock)
        Assert.NotEmpty(v)
        Assert.All(v, Sub(t) Assert.Equal(CInt(ProtocolArea.DataBlock), t.IDArea))
        Assert.Equal(10239, v(0).MaxAddress)

        ' Bytes per element and .NET type of every data type the driver decodes.
        For Each t As ProtocolDataType In [Enum].GetValues(GetType(ProtocolDataType))
            If t > ProtocolDataType.TYPE_ARRAY_LREAL Then Continue For
            Dim d = c.Definition.ElencoTipoDati.FindByID(t)
            Assert.NotNull(Type.GetType(d.TipoWin32))
            Assert.Equal(c.VarDataType.FindByID(t).Desc, d.Nome)
        Next
        Assert.Equal(12, c.Definition.ElencoTipoDati.FindByID(ProtocolDataType.TYPE_DTL).NumElem)
    End Sub

    <Fact>
    Public Sub TextsFollowTheLanguageSwitch()
        Dim ui = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en")
            Assert.Equal("Status", TestiCommon.Status)
            Assert.Equal("DINT: value out of range", String.Format(TestiS7.OutOfRange, "DINT"))
            Assert.Equal("Invalid address", PDU_Error.E8105)
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("it-IT")
            Assert.Equal("Stato", TestiCommon.Status)
            Assert.Equal("DINT: valore fuori dai limiti", String.Format(TestiS7.OutOfRange, "DINT"))
            Assert.Equal("Tipo dato", TestiComuni.TipoDato)
            Assert.Equal("Error Code (0x8105) - Indirizzo non valido", UtilityPDU.PDU_ErrorCodesToString(&H8105US))
        Finally
            Thread.CurrentThread.CurrentUICulture = ui
        End Try
    End Sub

End Class
