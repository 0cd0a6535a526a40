Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection

Namespace Utils

    ''' <summary>
    ''' Switches the UI language: setting ApplicationUICulture applies the texts (Text, ToolTipText,
    ''' HeaderText) of the new culture from the form resources to every ManagedControl and its parts.
    ''' </summary>
    Public Class CultureManager
        Inherits Component

        ''' <summary>
        ''' Each manager joins this shared list when built and leaves it in Dispose; the
        ''' ApplicationUICulture setter walks it under the same lock.
        ''' </summary>
        Private Shared ReadOnly mManagers As New List(Of CultureManager)
        Private Shared ReadOnly mProprieta() As String = {"Text", "ToolTipText", "HeaderText"}

        Public ReadOnly Property ExcludeProperties As New List(Of String)

        ''' <summary>
        ''' Adding itself to the container lets the form's Dispose reach this Dispose, which takes
        ''' the manager off the shared list.
        ''' </summary>
        Public Sub New(container As IContainer)
            container.Add(Me)
            SyncLock mManagers
                mManagers.Add(Me)
            End SyncLock
        End Sub

        Public Property ManagedControl As Control

        Public Shared Property ApplicationUICulture As CultureInfo
            Get
                Return Threading.Thread.CurrentThread.CurrentUICulture
            End Get
            Set(value As CultureInfo)
                ' Both the calling thread and threads started later get the culture; only managers
                ' whose ManagedControl is set are reapplied.
                Threading.Thread.CurrentThread.CurrentUICulture = value
                CultureInfo.DefaultThreadCurrentUICulture = value
                SyncLock mManagers
                    For Each m As CultureManager In mManagers
                        If m.ManagedControl IsNot Nothing Then m.applica(value)
                    Next
                End SyncLock
            End Set
        End Property

        Private Sub applica(culture As CultureInfo)
            Dim tipo As Type = ManagedControl.GetType()
            Dim rm As New ComponentResourceManager(tipo)
            Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
            ' Keys are listed from the invariant resources, so only texts the neutral resources
            ' hold are touched; each is then read with GetString for the new culture, which falls
            ' back to parent cultures.
            For Each voce As DictionaryEntry In rm.GetResourceSet(CultureInfo.InvariantCulture, True, True)
                Dim chiave As String = CStr(voce.Key)
                Dim punto As Integer = chiave.LastIndexOf("."c)
                ' A key with no dot, or starting with one, and any non-text value such as a size
                ' or an image are skipped.
                If punto < 1 OrElse Not TypeOf voce.Value Is String Then Continue For
                Dim prop As String = chiave.Substring(punto + 1)
                If Not mProprieta.Contains(prop) OrElse ExcludeProperties.Contains(prop) Then Continue For
                Dim nome As String = chiave.Substring(0, punto)
                Dim oggetto As Object = ManagedControl
                ' For example "$this.Text" sets the form's own Text, while "label1.ToolTipText"
                ' goes to the object held in that field; a name that matches no field is skipped.
                If nome <> "$this" Then
                    ' WithEvents fields are compiled as a property over the field "_name".
                    Dim f As FieldInfo = If(tipo.GetField(nome, flags), tipo.GetField("_" & nome, flags))
                    oggetto = If(f Is Nothing, Nothing, f.GetValue(ManagedControl))
                End If
                Dim p As PropertyInfo = If(oggetto Is Nothing, Nothing, oggetto.GetType().GetProperty(prop, GetType(String)))
                If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(oggetto, rm.GetString(chiave, culture), Nothing)
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            SyncLock mManagers
                mManagers.Remove(Me)
            End SyncLock
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
