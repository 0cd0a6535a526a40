Imports Landador.McLog

Public Enum TipoEsportazione
    ToModbus
    ToDatabase
End Enum

Module modMain
    Friend Test As Boolean
    Private mLandadorApplication As New LandadorApplication
    Public ReadOnly Property LandadorApplication() As LandadorApplication
        Get
            Return mLandadorApplication
        End Get
    End Property

    Private Function isProcessCommandLine() As Boolean
        Return False
    End Function

    <STAThread()>
    Public Sub Main()

        ' A non-interactive session means the process was started by the service control manager,
        ' so no window is shown. Mono reports every session as non-interactive: there a service
        ' runs under mono-service, whose own exe is then the first command-line argument.
        If (System.Environment.UserInteractive = False) AndAlso (Type.GetType("Mono.Runtime") Is Nothing OrElse Environment.GetCommandLineArgs()(0).EndsWith("mono-service.exe")) Then
            'Avvio come service
            mLandadorApplication.InitService(True, True)
        Else
            ' isProcessCommandLine always returns False, so this branch always runs.
            If (isProcessCommandLine = False) Then              'Se non ci sono parametri in input (dal S.O.) esegui il progarmmma normalmente
                'normal flow
                Try
                    ' Must run before any window is created, or it throws.
                    Application.SetCompatibleTextRenderingDefault(False)
                    Dim objMyAppl = New My.MyApp()
                    objMyAppl.Run(Environment.GetCommandLineArgs())
                Catch ex As Exception
                    ' The logger may not exist yet if startup failed early; the message box is
                    ' shown either way.
                    If (Not LandadorApplication.Logger Is Nothing) Then
                        LandadorApplication.Logger.WriteException(ex.ToString(), True)
                    End If
                    MsgBox(ex.ToString)
                End Try
            End If
        End If

    End Sub

End Module
