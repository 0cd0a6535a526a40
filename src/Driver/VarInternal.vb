' Holds an application-internal variable that keeps its value in memory and exposes it through
' IVariable. Setting Value stores it, pushes it to the OPC tag when a Handle has been assigned,
' and raises Updated. ItemID is built from the parent's ItemID, and writes requested through
' IVariable are handed to the parent's WriteVarInternal. Datatype and its description are derived
' from the current value rather than stored.
Imports Landador.Extensions
Imports Landador.Risorse.ConstDS

Namespace Driver
    Public Class VarInternal
        Implements IVariable

        Private ReadOnly mName As String
        Private mDescription As String
        Private mHandle As Integer, mValue As Object
        Private ReadOnly mIsWritable As Boolean
        Private mSottoscritta As Boolean
        Protected mDynamic As Boolean

        ''' <summary>
        ''' Stored as Object and converted back to IParentObject where it is used.
        ''' </summary>
        Private mParent As Object = Nothing
        Private ReadOnly mIsRoot As Boolean

        Private ReadOnly Property LandadorApplication As Landador.LandadorApplication
            Get
                Return modMain.LandadorApplication
            End Get
        End Property

        Public Sub New(name As String, description As String, isWritable As Boolean, initialValue As Object, parent As IParentObject)
            Me.New(name, description, isWritable, initialValue, parent, False)
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String, ByVal isWritable As Boolean, ByVal initialValue As Object, ByVal parent As IParentObject, ByVal isRoot As Boolean)
            mName = name
            mDescription = description
            mValue = initialValue
            mIsWritable = isWritable
            mParent = parent
            mIsRoot = isRoot
        End Sub

        ''' <summary>
        ''' Declared Overloads rather than Overrides, so only calls through a VarInternal reference
        ''' return ItemID. Calls through an Object reference use the base ToString.
        ''' </summary>
        Public Overloads Function ToString() As String
            Return ItemID
        End Function

#Region "Events declarations"
        Public Event Updated As IVariable.UpdatedEventHandler Implements IVariable.Updated
#End Region

#Region "Events"
        Friend Sub OnUpdated()
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub

#End Region

        ''' <summary>
        ''' The constructor fixes the name, and the private setter does nothing.
        ''' </summary>
        Public Property Name As String Implements IVariable.Name
            Get
                Return mName
            End Get
            Private Set(value As String)

            End Set
        End Property

        Public Property Description As String Implements IVariable.Description
            Get
                Return mDescription
            End Get
            Set(value As String)
                mDescription = value
            End Set
        End Property

        ''' <summary>
        ''' A Handle above 0 makes the Value setter update the OPC tag. The default of 0 skips that
        ''' update.
        ''' </summary>
        Friend Property Handle() As Integer
            Get
                Handle = mHandle
            End Get
            Set(ByVal Value As Integer)
                mHandle = Value
            End Set
        End Property

        Public Property Value As Object Implements IVariable.Value
            Get
                Return mValue
            End Get
            Set(ByVal Value As Object)
                ' mValue is set before UpdateTag and OnUpdated run, so anything they read from
                ' Value sees the new value.
                mValue = Value
                If Handle > 0 Then
                    LandadorApplicationOpc.UpdateTag(Me, Quality.Good)
                End If

                OnUpdated()
            End Set
        End Property

        Public ReadOnly Property IsWritable As Boolean Implements IVariable.IsWritable
            Get
                Return mIsWritable
            End Get
        End Property

        ''' <summary>
        ''' A root returns its bare name. Otherwise, a missing parent or a parent with a blank
        ''' ItemID gives an empty string. In every other case the two are joined with a dot: parent
        ''' ItemID Line1 and name Speed give Line1.Speed.
        ''' </summary>
        Friend ReadOnly Property ItemID As String
            Get
                If mIsRoot Then
                    Return mName
                End If

                If mParent Is Nothing Then
                    Return String.Empty
                End If

                Dim p As IParentObject = mParent
                If p.ItemID.IsEmptyOrWhiteSpace() Then
                    Return String.Empty
                End If
                Return p.ItemID & "." & mName
            End Get
        End Property

        <Xml.Serialization.XmlIgnore>
        Public Property Subscribed As Boolean Implements IVariable.Subscribed
            Get
                Return mSottoscritta
            End Get
            Set(value As Boolean)
                mSottoscritta = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore>
        Public Property Dynamic As Boolean Implements IVariable.Dynamic
            Get
                ' Always False, and the setter discards its value.
                Return False
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Public Property Datatype As Landador.Driver.ProtocolDataType Implements IVariable.Datatype
            Get
                ' Recomputed from the current value on each read, so it changes when a value of
                ' another type is assigned.
                Return LandadorApplication.GetDataType(mValue)
            End Get
            Private Set(value As Landador.Driver.ProtocolDataType)

            End Set
        End Property

        Public ReadOnly Property TipoDatiToString() As String Implements IVariable.TipoDatiToString
            Get
                ' Looks up the configured data-type row by Datatype and returns an empty string
                ' when no row matches.
                Dim rowTipoDati As VarDataTypeRow = LandadorApplication.Config.VarDataType.FindByID(Datatype)
                If rowTipoDati Is Nothing Then Return String.Empty

                Return rowTipoDati.Desc
            End Get
        End Property

        Public Property Length As Integer Implements IVariable.Length
            Get
                ' Always 1, and the setter discards its value.
                Return 1
            End Get
            Private Set(value As Integer)

            End Set
        End Property

        ''' <summary>
        ''' Returns False when there is no parent; otherwise the parent decides. Because newValue is
        ''' ByRef, the parent can replace it.
        ''' </summary>
        Friend Function WriteValue(ByRef newValue As Object) As Boolean
            If mParent Is Nothing Then Return False
            Dim parent As IParentObject = mParent
            Return parent.WriteVarInternal(Me, newValue)
        End Function

        ''' <summary>
        ''' Interface entry point that forwards to WriteValue, passing newValue on ByRef.
        ''' </summary>
        Private Function IVariable_WriteValue(ByRef newValue As Object) As Boolean Implements IVariable.WriteValue
            Return WriteValue(newValue)
        End Function

    End Class

End Namespace
