' Stores the layout of a mapping window: position, size, window state, three splitter positions
' and the column widths of two grids. The properties are plain get and set with no validation, so
' whatever the window code supplies is stored and returned unchanged.
Imports System.Xml.Serialization
Imports System.Windows.Forms

Public Class MappingSetting
    Private mLeft As Integer
    Private mTop As Integer
    Private mWidth As Integer
    Private mHeight As Integer

    ''' <summary>
    ''' Defaults to Normal, so a fresh instance restores an unmaximized window.
    ''' </summary>
    Private mState As FormWindowState = FormWindowState.Normal
    Private mSplitPosizion As Integer
    ''' <summary>
    ''' The two side splitters start at -1, while SplitPosizion starts at 0.
    ''' </summary>
    Private mLeftSplitPosizion As Integer = -1
    Private mRightSplitPosizion As Integer = -1

    ''' <summary>
    ''' These lists are created once and the references never change; column widths are changed by
    ''' editing the contents, not by replacing the list.
    ''' </summary>
    Private ReadOnly mLeftGrdColumnsWidth As New List(Of Integer)
    Private ReadOnly mRightGrdColumnsWidth As New List(Of Integer)

    Public Property Left As Integer
        Get
            Return mLeft
        End Get
        Set(ByVal value As Integer)
            mLeft = value
        End Set
    End Property
    Public Property Top As Integer
        Get
            Return mTop
        End Get
        Set(ByVal value As Integer)
            mTop = value
        End Set
    End Property
    Public Property Width As Integer
        Get
            Return mWidth
        End Get
        Set(ByVal value As Integer)
            mWidth = value
        End Set
    End Property
    Public Property Height As Integer
        Get
            Return mHeight
        End Get
        Set(ByVal value As Integer)
            mHeight = value
        End Set
    End Property
    Public Property State As FormWindowState
        Get
            Return mState
        End Get
        Set(ByVal value As FormWindowState)
            mState = value
        End Set
    End Property

    Public Property SplitPosizion As Integer
        Get
            Return mSplitPosizion
        End Get
        Set(ByVal value As Integer)
            mSplitPosizion = value
        End Set
    End Property
    Public Property LeftSplitPosizion As Integer
        Get
            Return mLeftSplitPosizion
        End Get
        Set(ByVal value As Integer)
            mLeftSplitPosizion = value
        End Set
    End Property
    Public Property RightSplitPosizion As Integer
        Get
            Return mRightSplitPosizion
        End Get
        Set(ByVal value As Integer)
            mRightSplitPosizion = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the live list, so edits by the caller change the stored widths directly.
    ''' </summary>
    Public ReadOnly Property LeftGrdColumnsWidth As List(Of Integer)
        Get
            Return mLeftGrdColumnsWidth
        End Get
    End Property
    Public ReadOnly Property RightGrdColumnsWidth As List(Of Integer)
        Get
            Return mRightGrdColumnsWidth
        End Get
    End Property

End Class
