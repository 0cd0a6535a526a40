Imports System.Xml.Serialization

Namespace Mapping
    ''' <summary>
    ''' Qualità del valore di un lato della mappatura.
    ''' </summary>
    Public Enum Quality
        Good
        [Error]
        Disconnected
    End Enum

    ''' <summary>
    ''' Un lato di una mappatura (S7, Modbus, database). MappedVar è l'altro lato della stessa
    ''' Mapping: Write gli passa i valori.
    ''' </summary>
    Public MustInherit Class Map
        <XmlIgnore()>
        Public Property MappedVar As Map

        Public MustOverride ReadOnly Property Parameters As List(Of String)
        Public MustOverride Sub Write(ByVal o As Object)
        Public MustOverride ReadOnly Property IsWritable As Boolean
        Public MustOverride Function GetValue() As Object
        Public MustOverride Function GetQuality() As Quality
    End Class
End Namespace
