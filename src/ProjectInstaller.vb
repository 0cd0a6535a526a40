' Registers the service with Windows when the assembly is installed; RunInstaller(True) lets the
' .NET installer tools find this class. The process installer sets the account the service runs
' under, and the service installer sets its names and start mode. Both are added to Installers so
' they run together.
Imports System.Configuration.Install
Imports System.ServiceProcess

<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer

#Region " Component Designer generated code "

    Friend WithEvents LandadorServiceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents LandadorServiceInstaller As System.ServiceProcess.ServiceInstaller

#End Region

    Public Sub New()
        MyBase.New()

        LandadorServiceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        LandadorServiceInstaller = New System.ServiceProcess.ServiceInstaller()

        'Installare il componente
        With LandadorServiceProcessInstaller
            ' LocalSystem is a built-in account, so no username or password is supplied.
            .Account = ServiceAccount.LocalSystem
            .Password = Nothing
            .Username = Nothing
        End With

        'Installare il LandadorServiceInstaller
        With LandadorServiceInstaller
            .Description = "Landador S7.Net to Modbus Service"
            ' The display name is simply the description text.
            .DisplayName = .Description
            ' Must equal the ServiceName set in the LandadorService constructor, or the
            ' installed service and the running one will not match.
            .ServiceName = "S7.Net2ModbusService"
            ' Automatic makes Windows start the service at boot without a manual start.
            .StartType = ServiceProcess.ServiceStartMode.Automatic
        End With

        'Aggiunta di installer.
        Installers.AddRange(New Installer() {LandadorServiceProcessInstaller, LandadorServiceInstaller})
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
