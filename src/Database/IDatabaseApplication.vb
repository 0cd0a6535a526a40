Namespace Database
    ''' <summary>
    ''' What the database module needs from the application (DatabaseApplication implements it).
    ''' </summary>
    Friend Interface IDatabaseApplication
        ReadOnly Property DriverAvviato As Boolean
        ReadOnly Property HTMLHelp As Landador.Configurazione.HTMLHelp
        ReadOnly Property Logger As Landador.McLog.Log
        Property Modificato As Boolean
        ReadOnly Property Project As Driver.DatabaseProject
        ReadOnly Property Icon As Icon
        Function LicenzaDatabaseOK() As Boolean
    End Interface
End Namespace
