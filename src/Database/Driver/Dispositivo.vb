Namespace Database.Driver
    ''' <summary>
    ''' A device is a table of its connection's database: one row per variable.
    ''' </summary>
    Public Class Dispositivo
        Private ReadOnly mVariabili As New Elenco(Of Variabile)(Sub(v, add) v.Dispositivo = If(add, Me, Nothing))

        ''' <summary>
        ''' The table's name.
        ''' </summary>
        Public Property Name As String

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Variabili As Elenco(Of Variabile)
            Get
                Return mVariabili
            End Get
        End Property

        Friend Property Connessione As ConnessioneDB

        Public Function GetVariabile(name As String) As Variabile
            Return mVariabili.FirstOrDefault(Function(v) v.Name = name)
        End Function
    End Class
End Namespace
