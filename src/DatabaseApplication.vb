' Implements IDatabaseApplication by forwarding each member to the LandadorApplication given at
' construction. Every getter reads the application when it is accessed, so the database module
' always sees current values. Icon is the one member taken from AssemblyVersion rather than from
' the application.
Imports System.Drawing
Imports Landador.Configurazione
Imports Landador.Database
Imports Landador.Database.Driver
Imports Landador.McLog

''' <summary>
''' Adapter that exposes LandadorApplication to the database module. It holds no state of its
''' own; every member reads or writes through to the application.
''' </summary>
Class DatabaseApplication
    Implements IDatabaseApplication

    Private ReadOnly mLandadorApplication As LandadorApplication

    Public Sub New(ByVal landadorApplication As LandadorApplication)
        mLandadorApplication = landadorApplication
    End Sub
    Public ReadOnly Property DriverAvviato As Boolean Implements IDatabaseApplication.DriverAvviato
        Get
            Return mLandadorApplication.DriverAvviato
        End Get
    End Property
    Public ReadOnly Property HTMLHelp As HTMLHelp Implements IDatabaseApplication.HTMLHelp
        Get
            Return mLandadorApplication.HTMLHelp
        End Get
    End Property
    Public ReadOnly Property Logger As Log Implements IDatabaseApplication.Logger
        Get
            Return mLandadorApplication.Logger
        End Get
    End Property
    ''' <summary>
    ''' The setter writes straight to the application, so a change flagged by the database module
    ''' marks the whole application as modified.
    ''' </summary>
    Public Property Modificato As Boolean Implements IDatabaseApplication.Modificato
        Get
            Return mLandadorApplication.Modificato
        End Get
        Set(ByVal value As Boolean)
            mLandadorApplication.Modificato = value
        End Set
    End Property
    ''' <summary>
    ''' Reads DatabaseProject from the application's Progetto on each access, so Progetto must be
    ''' set when this is read.
    ''' </summary>
    Public ReadOnly Property Project As DatabaseProject Implements IDatabaseApplication.Project
        Get
            Return mLandadorApplication.Progetto.DatabaseProject
        End Get
    End Property
    Public ReadOnly Property Icon As Icon Implements IDatabaseApplication.Icon
        Get
            Return AssemblyVersion.Icon
        End Get
    End Property
    ''' <summary>
    ''' The database licence check reduces to the Option3LicenseIsOK flag of the application's
    ''' License.
    ''' </summary>
    Public Function LicenzaDatabaseOK() As Boolean Implements IDatabaseApplication.LicenzaDatabaseOK
        Return mLandadorApplication.License.Option3LicenseIsOK
    End Function

End Class
