Imports System.Xml.Serialization

Namespace Database.Driver
    ''' <summary>
    ''' The database connections of the project (saved inside the .mosX file).
    ''' </summary>
    Public Class DatabaseProject
        Private ReadOnly mConnessioni As New List(Of ConnessioneDB)
        Private ReadOnly mDictionaryVars As New Dictionary(Of Variabile, Landador.Mapping.Mapping)

        Public ReadOnly Property Connessioni As List(Of ConnessioneDB)
            Get
                Return mConnessioni
            End Get
        End Property

        ''' <summary>
        ''' Database variable → its mapping; rebuilt from the mappings when the project is read.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property DictionaryVars As Dictionary(Of Variabile, Landador.Mapping.Mapping)
            Get
                Return mDictionaryVars
            End Get
        End Property

        Public Function GetConnessione(name As String) As ConnessioneDB
            Return mConnessioni.Find(Function(c) c.Name = name)
        End Function

        ''' <summary>
        ''' Without the database licence nothing is connected, so no value is written.
        ''' </summary>
        Public Sub ConnectAll()
            If mConnessioni.Count = 0 Then Exit Sub
            If Not modMain.LandadorApplication.LicenzaDatabaseOK() Then
                modMain.LandadorApplication.Logger.WriteError("Database - The database option is not licensed: no value is written.", True)
                Exit Sub
            End If
            For Each c In mConnessioni
                c.Connetti()
            Next
        End Sub

        Public Sub DisconnectAll()
            For Each c In mConnessioni
                c.Disconnetti()
            Next
        End Sub
    End Class
End Namespace
