Imports System.Configuration.Install
Imports System.ServiceProcess

''' <summary>
''' RunInstaller(True) lets the install tools find this installer and run it.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer

#Region " Component Designer generated code "

    Friend WithEvents TestServiceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents TestServiceInstaller As System.ServiceProcess.ServiceInstaller

#End Region

    Public Sub New()
        MyBase.New()

        TestServiceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        TestServiceInstaller = New System.ServiceProcess.ServiceInstaller()

        'Installare il componente
        With TestServiceProcessInstaller
            ' Runs as LocalSystem. Username and Password are used only with the User account,
            ' so they stay Nothing.
            .Account = ServiceAccount.LocalSystem
            .Password = Nothing
            .Username = Nothing
        End With

        'Installare il TestServiceInstaller
        With TestServiceInstaller
            .Description = "Landador S7.Net to Modbus Service"
            .DisplayName = .Description
            ' Must equal the ServiceName set in the LandadorService constructor, or the
            ' installed service and the running one will not match.
            .ServiceName = "S7.Net2ModbusService"
            ' Automatic: the service starts at boot.
            .StartType = ServiceProcess.ServiceStartMode.Automatic
        End With

        'Aggiunta di installer.
        Installers.AddRange(New Installer() {TestServiceProcessInstaller, TestServiceInstaller})
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
