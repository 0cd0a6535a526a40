Namespace Mapping
    ''' <summary>
    ''' Map backed by a database variable: each new value from the mapped side is written to the
    ''' variable's row.
    ''' </summary>
    Public Class DatabaseMap
        Inherits Map

        Private ReadOnly mVar As Landador.Database.Driver.Variabile
        Private mValore As String

        Public Sub New(v As Landador.Database.Driver.Variabile)
            mVar = v
        End Sub

        ''' <summary>
        ''' [connection, device, variable]; empty once the variable or its device was removed.
        ''' </summary>
        Public Overrides ReadOnly Property Parameters As List(Of String)
            Get
                Dim l As New List(Of String)
                If mVar.Dispositivo IsNot Nothing AndAlso mVar.Dispositivo.Connessione IsNot Nothing Then
                    l.Add(mVar.Dispositivo.Connessione.Name)
                    l.Add(mVar.Dispositivo.Name)
                    l.Add(mVar.Name)
                End If
                Return l
            End Get
        End Property

        ''' <summary>
        ''' Nothing (the S7 side has no value) and a value equal to the last one written are not
        ''' written.
        ''' </summary>
        Public Overrides Sub Write(ByVal o As Object)
            If o Is Nothing Then Exit Sub
            Dim valore As String = Landador.Utils.Converter.AllToString(o)
            If Not valore.Equals(mValore) AndAlso mVar.Scrivi(valore) Then mValore = valore
        End Sub

        Public Overrides ReadOnly Property IsWritable() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function GetValue() As Object
            Return mValore
        End Function

        Public Overrides Function GetQuality() As Quality
            If mVar.Dispositivo?.Connessione?.Connesso Then Return Quality.Good
            Return Quality.Disconnected
        End Function
    End Class
End Namespace
