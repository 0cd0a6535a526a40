Imports Npgsql

Namespace Database.Driver
    ''' <summary>
    ''' A PostgreSQL database, e.g.
    ''' ConnectionString = "Host=127.0.0.1;Port=5432;Database=postgres;Username=postgres;Password=..."
    ''' </summary>
    Public Class ConnessioneDB
        ''' <summary>
        ''' The callback gives each device added to the list this connection as its Connessione, and
        ''' clears it again when the device is removed.
        ''' </summary>
        Private ReadOnly mDispositivi As New Elenco(Of Dispositivo)(Sub(d, add) d.Connessione = If(add, Me, Nothing))
        ''' <summary>
        ''' Nothing means disconnected: Connesso and Scrivi test this field, and Disconnetti sets it
        ''' back.
        ''' </summary>
        Private mDataSource As NpgsqlDataSource

        Public Property Name As String
        Public Property ConnectionString As String

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Dispositivi As Elenco(Of Dispositivo)
            Get
                Return mDispositivi
            End Get
        End Property

        Public Function GetDispositivo(name As String) As Dispositivo
            ' Gives the first device with that name, or Nothing if there is none.
            Return mDispositivi.FirstOrDefault(Function(d) d.Name = name)
        End Function

        Friend ReadOnly Property Connesso As Boolean
            Get
                Return mDataSource IsNot Nothing
            End Get
        End Property

        Private Shared Function tabella(nome As String) As String
            ' Quotes a PostgreSQL identifier by doubling any inner double quote, so a device named
            ' A"B becomes "A""B". This keeps the name's case and lets it hold any character.
            Return """" & nome.Replace("""", """""") & """"
        End Function

        ''' <summary>
        ''' Creates each device's table when missing. On an error the connection stays
        ''' disconnected and writes nothing.
        ''' </summary>
        Friend Sub Connetti()
            Try
                mDataSource = NpgsqlDataSource.Create(ConnectionString)
                For Each d In mDispositivi
                    ' The table is named after the device. The name column is the primary key,
                    ' which the ON CONFLICT in Scrivi needs.
                    Using cmd = mDataSource.CreateCommand("CREATE TABLE IF NOT EXISTS " & tabella(d.Name) &
                                                          " (name text PRIMARY KEY, value text, timestamp timestamp)")
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                modMain.LandadorApplication.Logger.WriteInfo("Database - " & Name & ": connected.", True)
            Catch ex As Exception
                ' Tables made for earlier devices stay, but the source is dropped, so Scrivi
                ' returns False until Connetti succeeds.
                Disconnetti()
                modMain.LandadorApplication.Logger.WriteError("Database - " & Name & ": " & ex.Message, True)
            End Try
        End Sub

        Friend Sub Disconnetti()
            mDataSource?.Dispose()
            mDataSource = Nothing
        End Sub

        ''' <summary>
        ''' Inserts or updates the row (name, value, timestamp) of the table.
        ''' </summary>
        Friend Function Scrivi(nomeTabella As String, nome As String, valore As String) As Boolean
            ' The field is read once, so the Nothing test and the command use the same source even
            ' if Disconnetti runs in between.
            Dim ds = mDataSource
            If ds Is Nothing Then Return False
            Try
                ' Only the table name is spliced in, quoted by tabella; the values go as
                ' parameters. A second write for the same name overwrites its value and timestamp.
                Using cmd = ds.CreateCommand("INSERT INTO " & tabella(nomeTabella) & " (name, value, timestamp) VALUES (@name, @value, @timestamp)" &
                                             " ON CONFLICT (name) DO UPDATE SET value = EXCLUDED.value, timestamp = EXCLUDED.timestamp")
                    cmd.Parameters.AddWithValue("name", nome)
                    cmd.Parameters.AddWithValue("value", valore)
                    ' Now is local time, which fits the column's timestamp type, which has no time
                    ' zone.
                    cmd.Parameters.AddWithValue("timestamp", Now)
                    cmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As Exception
                ' A failed write is logged and gives False; the connection stays up for the next
                ' write.
                modMain.LandadorApplication.Logger.WriteError("Database - " & Name & " - " & nomeTabella & "." & nome & ": " & ex.Message, True)
                Return False
            End Try
        End Function
    End Class
End Namespace
