' Holds one installation record as four string properties: application name, installation code,
' registration code and host name. It round-trips through XmlSerializer. GetBytes writes it to XML
' bytes, and GetFromBytes and GetFromString read it back, returning Nothing on any deserialization
' error. Clone makes an independent copy by serializing and deserializing in memory. Restore loads
' a saved instance through the generic UserSettingsBase loader, with or without a file path.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Landador.Configurazione

Namespace Reg

    ''' <summary>
    ''' Informazioni per la gestione del registro delle istallazioni
    ''' </summary>
    Public Class ApplicationInfo
        Inherits UserSettingsBase

        ''' <summary>
        ''' Backing fields only; XmlSerializer writes the public read/write properties, so these
        ''' values reach the XML through them.
        ''' </summary>
        Dim mApplication As String
        Dim mInstallationCode As String
        Dim mRegistrationCode As String
        Dim mHostName As String

        Public Property Application() As String
            Get
                Return mApplication
            End Get
            Set(ByVal Value As String)
                mApplication = Value
            End Set
        End Property

        Public Property InstallationCode() As String
            Get
                Return mInstallationCode
            End Get
            Set(ByVal Value As String)
                mInstallationCode = Value
            End Set
        End Property

        Public Property RegistrationCode() As String
            Get
                Return mRegistrationCode
            End Get
            Set(ByVal Value As String)
                mRegistrationCode = Value
            End Set
        End Property

        Public Property HostName() As String
            Get
                Return mHostName
            End Get
            Set(ByVal Value As String)
                mHostName = Value
            End Set
        End Property

        ''' <summary>
        ''' Costruttore per la deserializzazione
        ''' </summary>
        Public Sub New()
            ' XmlSerializer needs a public parameterless constructor to create instances while
            ' reading.
            MyBase.New()
        End Sub

        Public Sub New(ByVal application As String, _
                       ByVal installationCode As String, _
                       ByVal registrationCode As String, _
                       ByVal hostName As String)
            ' All four values are stored as given, including Nothing.
            mApplication = application
            mInstallationCode = installationCode
            mRegistrationCode = registrationCode
            mHostName = hostName
        End Sub

        ''' <summary>
        ''' Ritorna l'array di byte
        ''' </summary>
        Public Function GetBytes() As Byte()
            ' ToArray returns the whole written buffer whatever the stream position.
            Dim stream As New MemoryStream()
            Dim serializer As New XmlSerializer(GetType(ApplicationInfo))
            serializer.Serialize(stream, Me)
            stream.Position = 0
            Return stream.ToArray
        End Function

        ''' <summary>
        ''' Ricostruisce l'oggetto a partire dall'array di byte
        ''' </summary>
        ''' <param name="bytes">Array</param>
        ''' <returns>L'oggetto o Nothing se fallisce</returns>
        Public Shared Function GetFromBytes(ByVal bytes() As Byte) As ApplicationInfo
            ' The bytes must hold XML in the form GetBytes produces.
            Dim stream As New MemoryStream(bytes)
            Dim serializer As New XmlSerializer(GetType(ApplicationInfo))
            Try
                stream.Position = 0
                Return DirectCast(serializer.Deserialize(stream), ApplicationInfo)
            Catch ex As Exception
                ' Malformed or foreign XML yields Nothing instead of an exception, so callers must
                ' check the result.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Parses an XML string of the same form; the reader is closed in Finally whether or not
        ''' parsing succeeds.
        ''' </summary>
        Public Overloads Shared Function GetFromString(ByVal s As String) As ApplicationInfo
            Dim sr As New IO.StringReader(s)
            Try
                Dim serializer As New Xml.Serialization.XmlSerializer(GetType(ApplicationInfo))
                Return DirectCast(serializer.Deserialize(sr), ApplicationInfo)
            Catch ex As Exception
                Return Nothing
            Finally
                sr.Close()
                sr.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' The copy is independent and carries only the public properties; unlike GetFromBytes,
        ''' errors here are not caught.
        ''' </summary>
        Public Overloads Function Clone() As ApplicationInfo
            Dim stream As New MemoryStream()
            Dim serializer As New XmlSerializer(GetType(ApplicationInfo))
            serializer.Serialize(stream, Me)
            stream.Position = 0
            Return DirectCast(serializer.Deserialize(stream), ApplicationInfo)
        End Function

        Public Overloads Shared Function Restore(ByVal file As String) As ApplicationInfo
            ' Loads from the given file through the generic base loader and casts the result to
            ' this type.
            Return DirectCast(UserSettingsBase.Restore(Of ApplicationInfo)(file), ApplicationInfo)
        End Function

        Public Overloads Shared Function Restore() As ApplicationInfo
            ' Same load without a path, leaving the location to UserSettingsBase.
            Return DirectCast(UserSettingsBase.Restore(Of ApplicationInfo)(), ApplicationInfo)
        End Function

    End Class

End Namespace
