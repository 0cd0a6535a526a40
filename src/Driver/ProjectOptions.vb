' Holds project-wide settings as plain get/set properties, each backed by a private field with its
' default, plus a link back to the owning Project. The setters store values as given, without
' range checks.
Option Explicit On
Option Strict On

Namespace Driver
''' <summary> Classe per gestire le opzioni di progetto </summary>
Public Class ProjectOptions
    ''' <summary>
    ''' The default OPC update rate is 100 ms, and the setter accepts any value.
    ''' </summary>
    Private mOPCServerRate As Integer = 100
    Private mUpdateValueOnlyOnChange As Boolean = False
    Private mUpdateValueAfterWrite As Boolean = False
    Private mRereadAfterWrite As Boolean = False
    ''' <summary>
    ''' This field has no initializer, so it starts as False.
    ''' </summary>
    Private mTimeFormatIsMS As Boolean
    Private mCloseWithClientConnected As Boolean = False
    Private mParent As Project = Nothing
    ''' <summary>
    ''' Each instance creates its own DateTimeFormats object, so a newly created options object does
    ''' not share it with another.
    ''' </summary>
    Private mDateTimeFormat As New Utility.DateTimeFormats

    ''' <summary>
    ''' XmlIgnore keeps this back reference out of XML serialization, so a deserialized object has
    ''' Parent as Nothing until something assigns it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property Parent() As Project
        Get
            Return Me.mParent
        End Get
        Set(ByVal Value As Project)
            Me.mParent = Value
        End Set
    End Property
    ''' <summary> Velocita' dei tags OPC in ms </summary>
    Public Property OPCServerRate() As Integer
        Get
            Return Me.mOPCServerRate
        End Get
        Set(ByVal Value As Integer)
            Me.mOPCServerRate = Value
        End Set
    End Property

    Public Property UpdateValueOnlyOnChange() As Boolean
        Get
            Return Me.mUpdateValueOnlyOnChange
        End Get
        Set(ByVal Value As Boolean)
            Me.mUpdateValueOnlyOnChange = Value
        End Set
    End Property

    Public Property UpdateValueAfterWrite() As Boolean
        Get
            Return Me.mUpdateValueAfterWrite
        End Get
        Set(ByVal Value As Boolean)
            Me.mUpdateValueAfterWrite = Value
        End Set
    End Property

    Public Property RereadAfterWrite() As Boolean
        Get
            Return Me.mRereadAfterWrite
        End Get
        Set(ByVal Value As Boolean)
            Me.mRereadAfterWrite = Value
        End Set
    End Property

    Public Property TimeFormatIsMS() As Boolean
        Get
            Return Me.mTimeFormatIsMS
        End Get
        Set(ByVal Value As Boolean)
            Me.mTimeFormatIsMS = Value
        End Set
    End Property

    Public Property CloseWithClientConnected() As Boolean
        Get
            Return Me.mCloseWithClientConnected
        End Get
        Set(ByVal Value As Boolean)
            Me.mCloseWithClientConnected = Value
        End Set
    End Property

    Public Property DateTimeFormat() As Utility.DateTimeFormats
        Get
            Return Me.mDateTimeFormat
        End Get
        Set(ByVal Value As Utility.DateTimeFormats)
            Me.mDateTimeFormat = Value
        End Set
    End Property

End Class
End Namespace
