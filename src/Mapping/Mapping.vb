Imports System.Xml.Serialization

Namespace Mapping
    ''' <summary>
    ''' Coppia di mappe collegate tra loro. Nel file di progetto restano solo i parametri dei due
    ''' lati (nomi), da cui Project.CheckMappings ricostruisce Map1 e Map2.
    ''' </summary>
    Public Class Mapping
        Private mParametersMap1 As New List(Of String)
        Private mParametersMap2 As New List(Of String)
        Private mMap1 As Map

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Collega subito i due lati, così una mappatura nuova trasferisce i valori senza
        ''' attendere il ricaricamento del progetto.
        ''' </summary>
        Public Sub New(map1 As Map, map2 As Map)
            Me.Map1 = map1
            Me.Map2 = map2
            map1.MappedVar = map2
            map2.MappedVar = map1
        End Sub

        ''' <summary>
        ''' Sostituita da Project.CheckMappings, la vecchia mappa S7 lascia la sua variabile: altrimenti
        ''' continuerebbe a scrivere sul vecchio lato mappato.
        ''' </summary>
        <XmlIgnore()>
        Public Property Map1 As Map
            Get
                Return mMap1
            End Get
            Set(value As Map)
                If TypeOf mMap1 Is S7Map AndAlso mMap1 IsNot value Then CType(mMap1, S7Map).Item = Nothing
                mMap1 = value
            End Set
        End Property

        <XmlIgnore()>
        Public Property Map2 As Map

        ''' <summary>
        ''' I parametri correnti della mappa se presente (così i nomi cambiati vengono salvati),
        ''' altrimenti quelli letti dal file.
        ''' </summary>
        Public Property ParametersMap1 As List(Of String)
            Get
                If Map1 IsNot Nothing Then Return Map1.Parameters
                Return mParametersMap1
            End Get
            Set(value As List(Of String))
                mParametersMap1 = value
            End Set
        End Property

        Public Property ParametersMap2 As List(Of String)
            Get
                If Map2 IsNot Nothing Then Return Map2.Parameters
                Return mParametersMap2
            End Get
            Set(value As List(Of String))
                mParametersMap2 = value
            End Set
        End Property
    End Class
End Namespace
