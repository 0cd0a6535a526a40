Imports System.IO

Namespace McLog

    ''' <summary>Kind of a log line; ImpostazioniLog says which kinds are written.</summary>
    Public Enum TipoLog
        Info
        [Error]
        Exception
        Trace
        Dati
    End Enum

    ''' <summary>The control that shows the log lines (LoggerControl).</summary>
    Public Interface ILogControl
        Property ColumnsWidth As List(Of Integer)
        Property HeaderBackColor As Color
        Sub AddLine(ora As String, tipo As TipoLog, testo As String)
    End Interface

    ''' <summary>
    ''' Log settings, saved with the application and service settings (XmlSerializer) and sent to
    ''' the service's clients (DataContractSerializer).
    ''' </summary>
    Public Class ImpostazioniLog
        ''' <summary>Log file; empty = the log's own name in App.CartellaDati. A relative name is taken from there.</summary>
        Public Property FileNome As String = String.Empty
        ''' <summary>Past this size (KB) the file is renamed to .1 (.1 to .2 ...); 0 = no limit.</summary>
        Public Property FileMaxKB As Integer = 1024
        ''' <summary>Files kept, the current one included.</summary>
        Public Property FileNumero As Integer = 5
        ''' <summary>Lines also go to the standard output.</summary>
        Public Property Console As Boolean
        ''' <summary>Lines are raised through Log.LineWritten, which the service sends to its clients.</summary>
        Public Property LogServer As Boolean = True
        Public Property Info As Boolean = True
        Public Property Errori As Boolean = True
        Public Property Eccezioni As Boolean = True
        Public Property Trace As Boolean = True
        ''' <summary>The frames sent and received (WriteDati): off by default, one line per frame.</summary>
        Public Property Dati As Boolean
    End Class

    ''' <summary>
    ''' Application log: each enabled line goes to the log file, to the attached LogControl, to the
    ''' console if set, and to LineWritten. Safe to call from any thread.
    ''' </summary>
    Public Class Log
        Implements IDisposable

        Private ReadOnly mLock As New Object
        Private ReadOnly mNome As String
        Private mImpostazioni As New ImpostazioniLog
        Private mWriter As StreamWriter

        Public Property DateTimeFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
        Public Property LogControl As ILogControl
        Public Event LineWritten(testo As String, tipo As TipoLog)

        ''' <param name="nome">Name of the default log file (nome.log in App.CartellaDati).</param>
        Public Sub New(nome As String)
            mNome = nome
        End Sub

        Public Sub New()
            Me.New(Configurazione.App.Nome)
        End Sub

        ''' <summary>Nothing stands for the defaults. A new value takes effect from the next line.</summary>
        Public Property Impostazioni As ImpostazioniLog
            Get
                Return mImpostazioni
            End Get
            Set(value As ImpostazioniLog)
                SyncLock mLock
                    mImpostazioni = If(value, New ImpostazioniLog)
                    chiudi()
                End SyncLock
            End Set
        End Property

        Public Sub WriteInfo(msg As String, suFile As Boolean)
            Write(msg, TipoLog.Info, suFile)
        End Sub
        Public Sub WriteError(msg As String, suFile As Boolean)
            Write(msg, TipoLog.Error, suFile)
        End Sub
        Public Sub WriteException(msg As String, suFile As Boolean)
            Write(msg, TipoLog.Exception, suFile)
        End Sub
        Public Sub WriteTrace(msg As String, suFile As Boolean)
            Write(msg, TipoLog.Trace, suFile)
        End Sub
        Public Sub WriteDati(msg As String, suFile As Boolean)
            Write(msg, TipoLog.Dati, suFile)
        End Sub
        Public Sub Write(msg As String, tipo As TipoLog)
            Write(msg, tipo, True)
        End Sub

        ''' <param name="suFile">False writes the line everywhere but in the file.</param>
        Public Sub Write(msg As String, tipo As TipoLog, suFile As Boolean)
            Dim imp As ImpostazioniLog = mImpostazioni
            Dim abilitato() As Boolean = {imp.Info, imp.Errori, imp.Eccezioni, imp.Trace, imp.Dati}
            If Not abilitato(tipo) Then Return
            Dim ora As String = Now.ToString(DateTimeFormat)
            Dim riga As String = String.Concat(ora, " ", tipo.ToString().PadRight(9), " ", msg)
            SyncLock mLock
                If suFile Then scriviFile(riga)
                If imp.Console Then System.Console.WriteLine(riga)
            End SyncLock
            If LogControl IsNot Nothing Then LogControl.AddLine(ora, tipo, msg)
            If imp.LogServer Then RaiseEvent LineWritten(riga, tipo)
        End Sub

        Public Sub Flush()
            SyncLock mLock
                If mWriter IsNot Nothing Then mWriter.Flush()
            End SyncLock
        End Sub

        ''' <summary>Closes the file; a later line opens it again.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock mLock
                chiudi()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Dialog for the log settings; the flags show the optional fields. OK changes Impostazioni in
        ''' place (the settings that hold the same object save it).
        ''' </summary>
        Public Function ShowSettingForm(owner As IWin32Window, help As Configurazione.HTMLHelp, showFileMax As Boolean, showFileNome As Boolean,
                                        showFileNumero As Boolean, showReset As Boolean, showConsole As Boolean, showLogServer As Boolean,
                                        helpPrefix As String) As DialogResult
            Using f As New frmImpostazioniLog(mImpostazioni, help, helpPrefix, showFileMax, showFileNome, showFileNumero, showReset, showConsole, showLogServer)
                Dim res As DialogResult = f.ShowDialog(owner)
                If res = DialogResult.OK Then Impostazioni = mImpostazioni
                Return res
            End Using
        End Function

        Private Function percorso() As String
            Dim nome As String = mImpostazioni.FileNome
            If String.IsNullOrWhiteSpace(nome) Then nome = mNome & ".log"
            Return Path.Combine(Configurazione.App.CartellaDati, nome)
        End Function

        Private Sub scriviFile(riga As String)
            Try
                If mWriter Is Nothing Then
                    Dim file As String = percorso()
                    Directory.CreateDirectory(Path.GetDirectoryName(file))
                    mWriter = New StreamWriter(New FileStream(file, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)) With {.AutoFlush = True}
                End If
                mWriter.WriteLine(riga)
                If mImpostazioni.FileMaxKB > 0 AndAlso mWriter.BaseStream.Length > mImpostazioni.FileMaxKB * 1024L Then ruota()
            Catch ex As Exception
                ' A log that cannot write must not stop the caller (often a driver thread).
                chiudi()
            End Try
        End Sub

        ''' <summary>file -> file.1 -> file.2 ...; the oldest one past FileNumero is deleted.</summary>
        Private Sub ruota()
            chiudi()
            Dim file As String = percorso()
            Dim n As Integer = Math.Max(mImpostazioni.FileNumero, 1)
            IO.File.Delete(If(n = 1, file, file & "." & (n - 1)))
            For i As Integer = n - 2 To 0 Step -1
                Dim da As String = If(i = 0, file, file & "." & i)
                If IO.File.Exists(da) Then IO.File.Move(da, file & "." & (i + 1))
            Next
        End Sub

        Private Sub chiudi()
            If mWriter IsNot Nothing Then mWriter.Dispose()
            mWriter = Nothing
        End Sub

    End Class

End Namespace
