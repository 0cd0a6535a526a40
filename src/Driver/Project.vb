' Holds a whole project: its S7 connections, Modbus slaves, a database project, and the mapping
' lists that link S7 variables to Modbus or database variables. Mappings are stored as name paths
' and turned into live links by CheckMappings. It resolves both ends, cross-links them, rebuilds
' the lookup dictionaries and drops any mapping that does not resolve. Restore runs CheckMappings
' right after loading, then strips dynamic variables. ConnectAll and DisconnectAll drive
' connections, slaves and the database project in opposite orders.
Imports System.IO
Imports Landador.Utility
Imports Landador.Configurazione
Imports Landador.Driver.Connessione
Imports Landador.Modbus
Imports Landador.Extensions
Imports Landador.Log
Imports Landador.Database
Imports Landador.Mapping
Imports Landador.ModbusUI
Imports System.Text.RegularExpressions

Namespace Driver
Public Class Project
    Inherits UserSettingsBase
    Implements IModbusSlaveProject, IDisposable

#Region "Property"
    ''' <summary>
    ''' Created with Me so the collection can report its owning project; the field is never
    ''' replaced.
    ''' </summary>
    Private ReadOnly mConnessioni As New Connessioni(Me)
    Private mOpzioniProgetto As ProjectOptions


    ''' <summary>
    ''' Declared WithEvents so the slaves' Log event reaches mSlaves_Log.
    ''' </summary>
    Private WithEvents mSlaves As New ModbusSlaves()

    Private mMappings As New List(Of Landador.Mapping.Mapping)
    ''' <summary>
    ''' Keyed by Modbus slave variable and rebuilt from mMappings by checkMBSlaveMappings, which
    ''' uses it to refuse a second mapping to the same variable.
    ''' </summary>
    Private mDictionaryVars As New Dictionary(Of Variable, Landador.Mapping.Mapping)

    Private mDatabaseProject As New Landador.Database.Driver.DatabaseProject
    ''' <summary>
    ''' Links S7 variables to variables of mDatabaseProject; the matching lookup table lives in
    ''' DatabaseProject.DictionaryVars.
    ''' </summary>
    Private mDatabaseMappings As New List(Of Landador.Mapping.Mapping)

    Private ReadOnly Property LandadorApplication As Landador.LandadorApplication
        Get
            Return modMain.LandadorApplication
        End Get
    End Property

    ''' <summary>
    ''' The setters here and on Version and DateTime discard the assigned value; each getter
    ''' recomputes from App or the current clock.
    ''' </summary>
    Public Property AppName As String Implements IModbusSlaveProject.AppName
        Get
            Return App.Nome
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property Version As String Implements IModbusSlaveProject.Version
        Get
            Return App.Versione
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property DateTime As String Implements IModbusSlaveProject.DateTime
        Get
            Return Microsoft.VisualBasic.Now.ToShortDateString & " " & Microsoft.VisualBasic.Now.ToShortTimeString
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Created lazily with Parent set to this project, so the getter never returns Nothing, even
    ''' right after Nothing was assigned.
    ''' </summary>
    Public Property OpzioniProgetto As ProjectOptions
        Get
            If (mOpzioniProgetto Is Nothing) Then
                mOpzioniProgetto = New ProjectOptions() With {.Parent = Me}
            End If
            Return mOpzioniProgetto
        End Get
        Set(value As ProjectOptions)
            mOpzioniProgetto = value
        End Set
    End Property

    Public ReadOnly Property Connessioni() As Connessioni
        Get
            Return mConnessioni
        End Get
    End Property
#End Region

#Region "New"
    ''' <summary>
    ''' CheckMappings runs before RemoveDynamicVariables, so mapping ends are looked up while
    ''' dynamic variables are still in their connections.
    ''' </summary>
    Public Shared Shadows Function Restore(file As String) As Project
        Dim restored As Project = UserSettingsBase.Restore(Of Project)(file)
        restored.CheckMappings()
        restored.RemoveDynamicVariables()
        Return restored
    End Function

    Public Shared Shadows Function Restore() As Project
        Return Restore(String.Empty)
    End Function

    Public Sub New()
        MyBase.New(False)
    End Sub

    Public Sub New(ByVal file As String)
        MyBase.New(file, False)
    End Sub
#End Region

#Region "Ricerca variabile e connessione"
    ''' <summary>
    ''' Linear scan in which the first name match wins. Nothing means no such connection, and
    ''' getS7Var relies on catching the failure that follows from it.
    ''' </summary>
    Public Function GetConnessione(ByVal name As String) As Connessione
        For Each c As Connessione In Me.Connessioni
            If c.Name = name Then
                Return c
            End If
        Next
        Return Nothing
    End Function
    Public Function IsPresent(name As String) As Boolean
        For Each item As Connessione In Connessioni
            If item.Name = name Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Examples: if "PLC" is taken it tries "PLC_1", "PLC_2" and so on. If "PLC07" is taken it
    ''' tries "PLC08", keeping the zero-padded width, and "PLC99" becomes "PLC100" because the
    ''' format sets only a minimum width.
    ''' </summary>
    Public Function GetUniqueConnName(name As String) As String
        If Not IsPresent(name) Then
            Return name
        End If

        Dim rgx As New Regex("\d+$")
        Dim numMatch As Match = rgx.Match(name)
        ' A trailing run of six or more digits goes to the underscore branch, so "A123456" becomes
        ' "A123456_1". Up to five digits always fit in an Integer for CInt.
        If numMatch.Success And numMatch.Length < 6 Then
            Dim sName As String = name.Substring(0, name.Length - numMatch.Length)
            Dim idx As Integer = CInt(numMatch.Value) + 1
            Dim numFormat As String = New String("0"c, numMatch.Length)
            While True
                If Not IsPresent(sName + idx.ToString(numFormat)) Then
                    Return sName + idx.ToString(numFormat)
                End If
                idx += 1
            End While
        Else
            Dim idx As Integer = 1
            While True
                If Not IsPresent(name + "_" + CStr(idx)) Then
                    Return name + "_" + CStr(idx)
                End If
                idx += 1
            End While
        End If
    End Function

#End Region

#Region "Mappings"
#Region "Remove Dynamic Variables"
    ''' <summary>
    ''' Each connection's dynamic variables are collected first and removed afterwards, so Variabili
    ''' is never changed while it is being enumerated.
    ''' </summary>
    Public Sub RemoveDynamicVariables()
        Dim dynVars As New List(Of Variabile)
        For Each c As Connessione In Me.mConnessioni
            dynVars.Clear()
            For Each v As Variabile In c.Variabili
                If v.Dynamic Then dynVars.Add(v)
            Next
            For Each v As Variabile In dynVars
                c.Variabili.Remove(v)
            Next
        Next
    End Sub
#End Region

#Region "Mappings"
    Public ReadOnly Property Slaves As ModbusSlaves Implements IModbusSlaveProject.Slaves
        Get
            Return mSlaves
        End Get
    End Property

    Public ReadOnly Property Mappings As System.Collections.Generic.List(Of Landador.Mapping.Mapping) Implements ModbusUI.IModbusSlaveProject.Mappings
        Get
            Return mMappings
        End Get
    End Property
    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property DictionaryVars As Dictionary(Of Variable, Landador.Mapping.Mapping) Implements ModbusUI.IModbusSlaveProject.DictionaryVars
        Get
            Return mDictionaryVars
        End Get
    End Property

    Public Sub CheckMappings()
        checkMBSlaveMappings()
        checkDatabaseMappings()
    End Sub

    ''' <summary>
    ''' Mappings that fail to resolve are gathered and removed after the loop, because mMappings
    ''' cannot change while For Each walks it.
    ''' </summary>
    Private Sub checkMBSlaveMappings()
        Dim mappingItem As Landador.Mapping.Mapping
        Dim mappingToDelete As New List(Of Landador.Mapping.Mapping)
        ' Cleared first so the dictionary reflects only the mappings that survive this pass.
        mDictionaryVars.Clear()
        For Each mappingItem In mMappings
            Dim varS7 = getS7Var(mappingItem.ParametersMap1)
            If varS7 Is Nothing Then
                mappingToDelete.Add(mappingItem)
            Else
                ' A fresh S7Map is built on every run, so calling CheckMappings again re-resolves
                ' all links by name.
                mappingItem.Map1 = New Landador.Mapping.S7Map(varS7)

                Dim varMBSlave = getModbusSlaveVar(mappingItem.ParametersMap2)
                ' A second mapping to the same Modbus variable is dropped: the first one wins.
                If varMBSlave Is Nothing OrElse mDictionaryVars.ContainsKey(varMBSlave) Then
                    mappingToDelete.Add(mappingItem)
                Else
                    mappingItem.Map2 = New ModbusSlaveMap(varMBSlave)

                    mappingItem.Map1.MappedVar = mappingItem.Map2
                    mappingItem.Map2.MappedVar = mappingItem.Map1

                    mDictionaryVars.Add(varMBSlave, mappingItem)
                End If
            End If
        Next
        For Each mappingItem In mappingToDelete
            mMappings.Remove(mappingItem)
        Next

        ' patch per eliminare le variabili modbus slave configurate che non sono state mappate
        ' e per cui nel project file sono state serializzate
        Dim mbVarsToRemove = New List(Of Variable)
        ' Runs once the dictionary is complete. Any slave variable without a surviving mapping is
        ' removed, including one whose mapping was dropped above because its S7 end did not
        ' resolve. Removal is deferred per memory area for the same enumeration reason as above.
        For Each slave In mSlaves
            For Each item As MemoryArea In slave.MemoryAreas
                mbVarsToRemove.Clear()
                For Each var In item.Variables
                    If Not mDictionaryVars.ContainsKey(var) Then
                        mbVarsToRemove.Add(var)
                    End If
                Next
                For Each var In mbVarsToRemove
                    item.Variables.Remove(var)
                Next
                mbVarsToRemove.Clear()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same pass as checkMBSlaveMappings, but for the database side. Stale database variables are
    ''' not pruned here, and duplicates are detected by Dictionary.Add throwing on an existing key.
    ''' </summary>
    Private Sub checkDatabaseMappings()
        Dim mappingItem As Landador.Mapping.Mapping
        Dim mappingToDelete As New List(Of Landador.Mapping.Mapping)
        DatabaseProject.DictionaryVars.Clear()
        For Each mappingItem In mDatabaseMappings
            Dim varS7 = getS7Var(mappingItem.ParametersMap1)
            If varS7 Is Nothing Then
                mappingToDelete.Add(mappingItem)
            Else
                mappingItem.Map1 = New Landador.Mapping.S7Map(varS7)

                Dim varDatabase = getDatabaseVar(mappingItem.ParametersMap2)
                If varDatabase Is Nothing Then
                    mappingToDelete.Add(mappingItem)
                Else
                    mappingItem.Map2 = New DatabaseMap(varDatabase)

                    mappingItem.Map1.MappedVar = mappingItem.Map2
                    mappingItem.Map2.MappedVar = mappingItem.Map1
                    ' A second mapping to the same database variable makes Add throw; the catch
                    ' drops that mapping, so the first one wins.
                    Try
                        DatabaseProject.DictionaryVars.Add(varDatabase, mappingItem)
                    Catch ex As Exception
                        mappingToDelete.Add(mappingItem)
                    End Try
                End If
            End If
        Next
        For Each mappingItem In mappingToDelete
            mDatabaseMappings.Remove(mappingItem)
        Next
    End Sub

    ''' <summary>
    ''' Expects exactly [connection name, variable name]. An unknown connection makes GetConnessione
    ''' return Nothing, so the chained call throws, and the catch turns that into Nothing.
    ''' </summary>
    Private Function getS7Var(parameters As List(Of String)) As Variabile
        If parameters.Count = 2 Then
            Try
                Return GetConnessione(parameters(0)).GetVariabile(parameters(1))
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Expects [slave, memory area, variable]; any lookup failure comes back as Nothing, so the
    ''' caller drops the mapping.
    ''' </summary>
    Private Function getModbusSlaveVar(parameters As List(Of String)) As Variable
        If parameters.Count = 3 Then
            Try
                Return mSlaves(parameters(0)).MemoryAreas(parameters(1)).Variables.GetVariable(parameters(2))
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Expects [connection, device, variable] within mDatabaseProject; failures become Nothing, as
    ''' in the other lookups.
    ''' </summary>
    Private Function getDatabaseVar(parameters As List(Of String)) As Landador.Database.Driver.Variabile
        If parameters.Count = 3 Then
            Try
                Return mDatabaseProject.GetConnessione(parameters(0)).GetDispositivo(parameters(1)).GetVariabile(parameters(2))
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Forwards slave log messages to the application logger with a prefix, keeping their original
    ''' type.
    ''' </summary>
    Private Sub mSlaves_Log(sender As Object, e As LogEventArgs) Handles mSlaves.Log
        LandadorApplication.Logger.Write("Modbus Slave - " & e.Message, e.Type)
    End Sub
#End Region


#Region "Database"
    Property DatabaseProject As Landador.Database.Driver.DatabaseProject
        Get
            Return mDatabaseProject
        End Get
        Set(value As Landador.Database.Driver.DatabaseProject)
            mDatabaseProject = value
        End Set
    End Property

    ReadOnly Property DatabaseMappings As List(Of Landador.Mapping.Mapping)
        Get
            Return mDatabaseMappings
        End Get
    End Property
#End Region
#End Region

#Region "Routine Dispose"
    Private disposedValue As Boolean

    ''' <summary>
    ''' The managed teardown runs only on the first call and only when called through Dispose().
    ''' RemoveAll also strips each connection's variables and tags, and disposedValue is set on
    ''' every call.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                mConnessioni.RemoveAll()
                mSlaves.Clear()
                Mappings.Clear()
                mDictionaryVars.Clear()
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Routine Connessione"
    ''' <summary>
    ''' Connette tutte le connessioni
    ''' </summary>
    ''' <param name="simulation">Connette in simulazione</param>
    Public Sub ConnectAll(Optional simulation As Boolean = False)
        ' Having no S7 connections is an error, raised before any slave or database connection is
        ' tried. An exception from any Connetti also stops the steps after it.
        If mConnessioni.Count = 0 Then
            Throw New Exception(Risorse.TestiCommon.strConnessione1)
        Else
            For Each con In mConnessioni
                con.Connetti(simulation)
            Next
        End If

        For Each slave In mSlaves
            slave.Connect()
        Next

        Me.mDatabaseProject.ConnectAll()
    End Sub

    Public Sub DisconnectAll()
        ' Reverse of ConnectAll: the database goes first, then the slaves, then the S7
        ' connections.
        Me.mDatabaseProject.DisconnectAll()

        For Each slave In mSlaves
            slave.Disconnect()
        Next

        For Each con In mConnessioni
            con.Disconnetti()
        Next

        ' Runs last, so dynamic variables are discarded only after their connections are closed.
        RemoveDynamicVariables()
    End Sub
#End Region

End Class
End Namespace
