Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Npgsql
Imports Landador.Database
Imports Landador.Database.Driver
Imports Landador.Mapping

''' <summary>
''' A PostgreSQL server of the tests' own: initdb and pg_ctl in a temporary folder, on a free
''' local port (run as the postgres user when the tests run as root).
''' </summary>
Public Class PostgresServer
    Implements IDisposable

    ''' <summary>
    ''' Each server instance gets its own temporary folder, named with a GUID in "N" format (32 hex
    ''' digits, no hyphens). The folder holds the data directory, the server log and the Unix socket
    ''' (-k), and Dispose removes all of it.
    ''' </summary>
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "pg" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Takes the folder under /usr/lib/postgresql whose name is greatest by string comparison; for
    ''' example, of "14" and "16" it takes "16". The field initializer runs before the body of Sub
    ''' New, so the binaries are located before any command runs.
    ''' </summary>
    Private ReadOnly mBin As String = Directory.GetDirectories("/usr/lib/postgresql").Max() & "/bin/"
    Public ReadOnly ConnectionString As String

    Public Sub New()
        ' Binding to port 0 lets the OS choose a free loopback port. The listener is stopped
        ' straight away so the server can bind that number.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Directory.CreateDirectory(mDir)
        ' initdb refuses to run as root, so under root the folder is handed to the postgres user,
        ' and pg runs every binary as that user.
        If Environment.UserName = "root" Then esegui("chown", "postgres " & mDir)
        ' With trust authentication the connection string needs no password. -U makes the
        ' superuser "postgres", the name used in ConnectionString.
        pg("initdb", "-D " & mDir & "/data -U postgres --auth=trust")
        ' -w makes pg_ctl return only once the server accepts connections, so the first Query can
        ' run at once. The -o options set the port, put the socket in the private folder, and
        ' limit TCP to loopback.
        pg("pg_ctl", "-D " & mDir & "/data -l " & mDir & "/log -w -o ""-p " & port & " -k " & mDir & " -c listen_addresses=127.0.0.1"" start")
        ' Mono's WCF client leaves an ambient transaction on the thread that ran the channel test;
        ' without Enlist=false the connections here would join it and never commit.
        ConnectionString = "Host=127.0.0.1;Port=" & port & ";Database=postgres;Username=postgres;Enlist=false"
    End Sub

    ''' <summary>
    ''' Routes each PostgreSQL binary through runuser when the tests run as root. Otherwise it
    ''' starts the binary directly from mBin.
    ''' </summary>
    Private Sub pg(cmd As String, args As String)
        If Environment.UserName = "root" Then
            esegui("runuser", "-u postgres -- " & mBin & cmd & " " & args)
        Else
            esegui(mBin & cmd, args)
        End If
    End Sub

    ''' <summary>
    ''' Runs a process to completion and captures stdout, then stderr. Any non-zero exit code
    ''' becomes an exception carrying the command line and everything it printed, so a failed initdb
    ''' or pg_ctl shows its own message.
    ''' </summary>
    Private Shared Sub esegui(file As String, args As String)
        Using p = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim testo As String = p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(file & " " & args & ": " & testo)
        End Using
    End Sub

    ''' <summary>
    ''' Opens a fresh connection for each call and returns the first column of the first row. The
    ''' tests use it to check what the code under test left in the database.
    ''' </summary>
    Public Function Query(sql As String) As Object
        Using cn As New NpgsqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An immediate stop skips the clean shutdown; the data is thrown away with the folder on
        ' the next line.
        pg("pg_ctl", "-D " & mDir & "/data -m immediate stop")
        Directory.Delete(mDir, True)
    End Sub
End Class

''' <summary>
''' Through IClassFixture, xUnit builds one PostgresServer for all the tests in this class and
''' disposes it after the last one.
''' </summary>
Public Class DatabaseTests
    Implements IClassFixture(Of PostgresServer)

    Private ReadOnly mServer As PostgresServer

    ''' <summary>
    ''' A minimal application object: apart from Modificato, the properties are never assigned and
    ''' keep their defaults. Only Logger and LicenzaDatabaseOK carry behaviour.
    ''' </summary>
    Private Class AppProva
        Implements IDatabaseApplication
        Public ReadOnly Property DriverAvviato As Boolean Implements IDatabaseApplication.DriverAvviato
        Public ReadOnly Property HTMLHelp As Landador.Configurazione.HTMLHelp Implements IDatabaseApplication.HTMLHelp
        Public ReadOnly Property Logger As New Landador.McLog.Log("DatabaseTests") Implements IDatabaseApplication.Logger
        Public Property Modificato As Boolean Implements IDatabaseApplication.Modificato
        Public ReadOnly Property Project As DatabaseProject Implements IDatabaseApplication.Project
        Public ReadOnly Property Icon As System.Drawing.Icon Implements IDatabaseApplication.Icon
        Public Function LicenzaDatabaseOK() As Boolean Implements IDatabaseApplication.LicenzaDatabaseOK
            Return New Landador.Licenza().Option3LicenseIsOK
        End Function
    End Class

    Public Sub New(server As PostgresServer)
        mServer = server
        ' The application object is module-wide, and xUnit constructs the class once per test, so
        ' each test installs a new AppProva before running.
        Landador.Database.modMain.LandadorApplication = New AppProva()
    End Sub

    ''' <summary>A project with connection DB1 to the test server, device (table) tabella, variable v1.</summary>
    Private Function progetto(tabella As String, ByRef v As Variabile) As DatabaseProject
        ' The device's name is used as the table name, and the new variable goes back to the
        ' caller through the ByRef parameter.
        Dim p As New DatabaseProject
        Dim c As New ConnessioneDB With {.Name = "DB1", .ConnectionString = mServer.ConnectionString}
        Dim d As New Dispositivo With {.Name = tabella}
        v = New Variabile With {.Name = "v1"}
        p.Connessioni.Add(c)
        c.Dispositivi.Add(d)
        d.Variabili.Add(v)
        Return p
    End Function

    <Fact>
    Public Sub WithoutTheDatabaseLicenceNothingIsWritten()
        Dim v As Variabile = Nothing
        Dim p = progetto("demo", v)
        p.ConnectAll()
        Call New DatabaseMap(v).Write(12)
        ' to_regclass yields NULL when no relation of that name exists, so True means the write
        ' created no table.
        Assert.Equal(True, mServer.Query("SELECT to_regclass('demo') IS NULL"))
    End Sub

    <Fact>
    Public Sub MappedValuesAreWrittenToTheirRowAndUpdated()
        Dim v As Variabile = Nothing
        Dim p = progetto("Tags", v)
        p.Connessioni(0).Connetti() ' past the licence check
        Dim m As New DatabaseMap(v)
        ' Parameters list the names of the connection, the device and the variable, in that order.
        Assert.Equal({"DB1", "Tags", "v1"}, m.Parameters.ToArray())
        m.Write(12)
        ' The table name is quoted because PostgreSQL folds unquoted names to lower case, and
        ' "Tags" is mixed case. The value column comes back as the text "12".
        Assert.Equal("12", mServer.Query("SELECT value FROM ""Tags"" WHERE name = 'v1'"))
        m.Write(13)
        Assert.Equal("13", mServer.Query("SELECT value FROM ""Tags"" WHERE name = 'v1'"))
        ' A count of 1 after two writes shows the second write updated the existing row rather
        ' than inserting another.
        Assert.Equal(1L, mServer.Query("SELECT count(*) FROM ""Tags"""))
        p.DisconnectAll()
    End Sub
End Class
