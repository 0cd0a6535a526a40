' Implements IModbusSlaveApplication for the Modbus module by forwarding to the
' LandadorApplication passed in. Project hands back the application's Progetto object itself typed
' as IModbusSlaveProject, whereas the database adapter returns only Progetto.DatabaseProject.
' MainForm is the only state kept here and stays Nothing until it is assigned.
Imports System.Drawing
Imports Landador.Configurazione
Imports Landador.ModbusUI
Imports Landador.McLog

''' <summary>
''' Pass-through adapter for the Modbus module. MainForm is the only value kept locally;
''' everything else reads or writes through to LandadorApplication.
''' </summary>
Class ModbusSlaveApplication
    Implements IModbusSlaveApplication

    Private ReadOnly mLandadorApplication As LandadorApplication
    Private mMainForm As IModbusSlaveForm

    Public Sub New(ByVal landadorApplication As LandadorApplication)
        mLandadorApplication = landadorApplication
    End Sub

    Public ReadOnly Property DriverAvviato As Boolean Implements IModbusSlaveApplication.DriverAvviato
        Get
            Return mLandadorApplication.DriverAvviato
        End Get
    End Property

    Public ReadOnly Property HTMLHelp As HTMLHelp Implements IModbusSlaveApplication.HTMLHelp
        Get
            Return mLandadorApplication.HTMLHelp
        End Get
    End Property

    Public ReadOnly Property Logger As Log Implements IModbusSlaveApplication.Logger
        Get
            Return mLandadorApplication.Logger
        End Get
    End Property
    ''' <summary>
    ''' Writes straight through, so a change flagged by the Modbus module marks the whole
    ''' application as modified.
    ''' </summary>
    Public Property Modificato As Boolean Implements IModbusSlaveApplication.Modificato
        Get
            Return mLandadorApplication.Modificato
        End Get
        Set(ByVal value As Boolean)
            mLandadorApplication.Modificato = value
        End Set
    End Property

    Public ReadOnly Property Icon As Icon Implements IModbusSlaveApplication.Icon
        Get
            Return AssemblyVersion.Icon
        End Get
    End Property


    ''' <summary>
    ''' Returns the same Progetto instance the rest of the application uses, read on each access.
    ''' </summary>
    Public ReadOnly Property Project As IModbusSlaveProject Implements IModbusSlaveApplication.Project
        Get
            Return mLandadorApplication.Progetto
        End Get
    End Property

    ''' <summary>
    ''' Only stored here; nothing in this class reads it.
    ''' </summary>
    Public Property MainForm As IModbusSlaveForm Implements IModbusSlaveApplication.MainForm
        Get
            Return mMainForm
        End Get
        Set(ByVal value As IModbusSlaveForm)
            mMainForm = value
        End Set
    End Property
End Class
