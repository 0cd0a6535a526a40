Imports System.Xml.Serialization

Namespace Database.Driver
    ''' <summary>
    ''' A row of its device's table. The XML name differs from Landador.Driver.Variabile, which is
    ''' in the same project file.
    ''' </summary>
    <XmlType("VariabileDB")>
    Public Class Variabile
        Public Property Name As String

        ''' <summary>
        ''' Set by Dispositivo.Variabili; Nothing once the variable is removed.
        ''' </summary>
        Friend Property Dispositivo As Dispositivo

        ''' <summary>
        ''' Writes the value to this variable's row. False when nothing was written (removed
        ''' variable, connection not connected, or an error, which is logged).
        ''' </summary>
        Friend Function Scrivi(valore As String) As Boolean
            If Dispositivo Is Nothing OrElse Dispositivo.Connessione Is Nothing Then Return False
            Return Dispositivo.Connessione.Scrivi(Dispositivo.Name, Name, valore)
        End Function
    End Class
End Namespace
