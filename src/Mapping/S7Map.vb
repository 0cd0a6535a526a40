' Connects one driver variable to the mapping layer in both directions. When the variable raises
' Updated, its value is pushed to the base class's MappedVar, if one is set. Write sends a value
' down to the variable only when it differs from the current one. GetQuality turns the variable's
' connection status into a Quality.
Imports Landador.Communication
Imports System.ServiceModel
Imports Landador.Driver
Imports Landador.McLog
Imports System.Xml.Serialization

Namespace Mapping
    Public Class S7Map
        Inherits Map

#Region " Fields "
        ''' <summary>
        ''' WithEvents moves the Updated subscription to the new variable whenever Item is
        ''' reassigned.
        ''' </summary>
        Private WithEvents mItem As Landador.Driver.Variabile
#End Region

#Region " Properies "
        ''' <summary>
        ''' Returns the connection name followed by the variable name, or an empty list when the
        ''' item or its connection is missing.
        ''' </summary>
        Public Overrides ReadOnly Property Parameters As List(Of String)
            Get
                Dim l As New List(Of String)
                If mItem IsNot Nothing AndAlso mItem.Connessione IsNot Nothing Then
                    l.Add(mItem.Connessione.Name)
                    l.Add(mItem.Name)
                End If
                Return l
            End Get
        End Property
        <XmlIgnore()>
        Public Property Item As Variabile
            Get
                Return mItem
            End Get
            Set(value As Variabile)
                mItem = value
            End Set
        End Property

#End Region

#Region " Costructor "
        Public Sub New(item As Variabile)
            Me.Item = item
        End Sub
#End Region

#Region " Methods override "
        Private Sub mItem_Updated(sender As Object, e As EventArgs) Handles mItem.Updated
            ' The null-conditional call makes an update a no-op while no MappedVar is assigned.
            MappedVar?.Write(mItem.Value)
        End Sub

        Public Overrides Sub Write(ByVal o As Object)
            ' Equal values skip the driver write. Unlike GetValue, this assumes mItem is set.
            If Not DriverCommon.Equals(o, mItem.Value) Then
                mItem.WriteValue(o)
            End If
        End Sub

        Public Overrides ReadOnly Property IsWritable() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function GetValue() As Object
            If mItem Is Nothing Then Return Nothing
            Return mItem.Value
        End Function

        Public Overrides Function GetQuality() As Quality
            ' Connesso maps to Good and Errore to Error; no item, or any other status, gives
            ' Disconnected.
            If mItem Is Nothing Then Return Quality.Disconnected
            Select Case mItem.Status
                Case Driver.StatoEnum.Connesso
                    Return Quality.Good
                Case Driver.StatoEnum.Errore
                    Return Quality.Error
                Case Else
                    Return Quality.Disconnected
            End Select
        End Function
#End Region

    End Class
End Namespace
