Imports System.Reflection

Namespace Configurazione

    ''' <summary>Name, description and version of the program, from its assembly attributes.</summary>
    Public NotInheritable Class App
        Private Shared ReadOnly mAssembly As Assembly = GetType(App).Assembly

        ''' <summary>Folder for the settings, log and service files: one the user can write.</summary>
        Public Shared ReadOnly Property CartellaDati As String =
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Landador")

        Public Shared ReadOnly Property Nome As String
            Get
                Return mAssembly.GetCustomAttribute(Of AssemblyTitleAttribute)().Title
            End Get
        End Property

        ''' <summary>The description attribute, else the product name.</summary>
        Public Shared ReadOnly Property Descrizione As String
            Get
                Dim d As AssemblyDescriptionAttribute = mAssembly.GetCustomAttribute(Of AssemblyDescriptionAttribute)()
                Return If(d IsNot Nothing AndAlso d.Description <> "", d.Description, mAssembly.GetCustomAttribute(Of AssemblyProductAttribute)().Product)
            End Get
        End Property

        ''' <summary>Major.Minor</summary>
        Public Shared ReadOnly Property Versione As String
            Get
                Return mAssembly.GetName().Version.ToString(2)
            End Get
        End Property

        ''' <summary>"V Major.Minor.Build"</summary>
        Public Shared ReadOnly Property VersioneFormattata As String
            Get
                Return "V " & mAssembly.GetName().Version.ToString(3)
            End Get
        End Property

        ''' <summary>Major.Minor.Build.Revision</summary>
        Public Shared ReadOnly Property VersioneConRevisione As String
            Get
                Return mAssembly.GetName().Version.ToString(4)
            End Get
        End Property

        ''' <summary>VersioneFormattata and the build date (the date of the program file).</summary>
        Public Shared ReadOnly Property FullVersionFormatted As String
            Get
                Return String.Concat(VersioneFormattata, " (", IO.File.GetLastWriteTime(mAssembly.Location).ToShortDateString(), ")")
            End Get
        End Property
    End Class

    ''' <summary>Kept for a caller that creates one and uses nothing of it.</summary>
    Public Class INI
    End Class

End Namespace
