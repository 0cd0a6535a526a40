' Nessun blocco Namespace: la classe sta nella radice Landador, dove la cerca LandadorApplication.vb.

''' <summary>
''' Testi delle finestre del modulo Modbus nella lingua dell'interfaccia: UpdateLanguage li
''' sceglie secondo la cultura corrente (italiano o inglese).
''' </summary>
Public NotInheritable Class ModbusUIConfig
    Friend Shared AddSlave, AddArea, Remove, Mapping, Close As String

    Shared Sub New()
        UpdateLanguage()
    End Sub

    Public Shared Sub UpdateLanguage()
        Dim it As Boolean = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it"
        AddSlave = If(it, "Aggiungi slave", "Add slave")
        AddArea = If(it, "Aggiungi area", "Add area")
        Remove = If(it, "Elimina", "Remove")
        Mapping = If(it, "Mappatura...", "Mapping...")
        Close = If(it, "Chiudi", "Close")
    End Sub
End Class
