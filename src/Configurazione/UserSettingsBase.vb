Imports System.IO
Imports System.Xml.Serialization

Namespace Configurazione

    ''' <summary>
    ''' Base of the settings and project files: the public read/write properties of the derived
    ''' class are saved to File as XML (XmlSerializer) and read back by Restore.
    ''' </summary>
    Public Class UserSettingsBase

        Private mFile As String
        Private mBackupFile As Boolean

        Public Sub New()
            Me.New(String.Empty, True)
        End Sub
        Public Sub New(file As String)
            Me.New(file, True)
        End Sub
        Public Sub New(backup As Boolean)
            Me.New(String.Empty, backup)
        End Sub
        ''' <param name="file">Empty = the default file, TypeName.xml in App.CartellaDati.</param>
        ''' <param name="backup">Keep the previous file as file.bak on Save.</param>
        Public Sub New(file As String, backup As Boolean)
            mFile = If(String.IsNullOrEmpty(file), fileDefault(Me.GetType()), file)
            mBackupFile = backup
        End Sub

        <XmlIgnore()> Public ReadOnly Property File As String
            Get
                Return mFile
            End Get
        End Property

        <XmlIgnore(), Runtime.Serialization.IgnoreDataMember()> Public Property BackupFile As Boolean
            Get
                Return mBackupFile
            End Get
            Set(value As Boolean)
                mBackupFile = value
            End Set
        End Property

        Public Sub Save()
            ' Serialized first, so a failure leaves the old file untouched.
            Dim ms As New MemoryStream()
            Call New XmlSerializer(Me.GetType()).Serialize(ms, Me)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(mFile)))
            If mBackupFile AndAlso IO.File.Exists(mFile) Then IO.File.Copy(mFile, mFile & ".bak", True)
            IO.File.WriteAllBytes(mFile, ms.ToArray())
        End Sub

        Public Sub Save(file As String)
            mFile = file
            Save()
        End Sub

        ''' <summary>Reads the file (empty = the default file); the result carries it as File.</summary>
        Public Shared Function Restore(Of T As UserSettingsBase)(file As String) As T
            If String.IsNullOrEmpty(file) Then file = fileDefault(GetType(T))
            Dim res As T
            Using fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read)
                res = DirectCast(New XmlSerializer(GetType(T)).Deserialize(fs), T)
            End Using
            DirectCast(res, UserSettingsBase).mFile = file
            Return res
        End Function

        Public Shared Function Restore(Of T As UserSettingsBase)() As T
            Return Restore(Of T)(String.Empty)
        End Function

        Private Shared Function fileDefault(tipo As Type) As String
            Return Path.Combine(App.CartellaDati, tipo.Name & ".xml")
        End Function

    End Class

End Namespace
