Namespace Controlli

    ''' <summary>The windows' tree view; nothing beyond TreeView is used.</summary>
    Public Class TreeViewEx
        Inherits TreeView
    End Class

    ''' <summary>The windows' button; its image comes from IconImageList.SetImageList and the ImageKey.</summary>
    Public Class ButtonEx2
        Inherits Button
    End Class

    Public Class ComboBoxEx2
        Inherits ComboBox
    End Class

    Public Class GroupBoxEx
        Inherits GroupBox
    End Class

    Public Class ListViewEx
        Inherits ListView

        ''' <summary>Header colour of the lists (the log list takes it, the main tabs follow it).</summary>
        Public Shared ReadOnly DefaultHeaderBackColor As Color = Color.FromArgb(213, 228, 242)
    End Class

    Public Class TabControlEx
        Inherits TabControl

        Private mSelectedTabColor As Color

        Public Property Bevel As Boolean
        Public Property TabColorDarker As Boolean
        Public Property UseBackColorBehindTabs As Boolean

        ''' <summary>Setting it paints the selected tab in this colour (the tabs are then drawn here).</summary>
        Public Property SelectedTabColor As Color
            Get
                Return mSelectedTabColor
            End Get
            Set(value As Color)
                mSelectedTabColor = value
                DrawMode = TabDrawMode.OwnerDrawFixed
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            Dim tp As TabPage = TabPages(e.Index)
            Using b As New SolidBrush(If(e.Index = SelectedIndex, mSelectedTabColor, tp.BackColor))
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, tp.Text, Font, e.Bounds, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    Public Class NumericUpDownEx
        Inherits NumericUpDown

        Public ReadOnly Property ByteValue As Byte
            Get
                Return CByte(Value)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A text box checked against a regular expression (Pattern, on the whole text) and, for
    ''' numbers, against MinValue/MaxValue; ZeroOrOne also accepts an empty text.
    ''' </summary>
    Public Class RegExTextBox2
        Inherits TextBox

        Public Property Pattern As String
        Public Property RegExType As RegularExpressions.RegExp.Patterns
        ''' <summary>Which message GetErrorMessage gives.</summary>
        Public Property RegExMsgType As RegularExpressions.RegExp.Patterns
        Public Property ZeroOrOne As Boolean
        ''' <summary>Range of a number typed; a bound that is empty or not a number is not checked.</summary>
        Public Property MinValue As String
        Public Property MaxValue As String

        Public ReadOnly Property IsValid As Boolean
            Get
                If ZeroOrOne AndAlso Text = "" Then Return True
                If Not String.IsNullOrEmpty(Pattern) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(Text, Pattern) Then Return False
                Dim v, limite As Double
                If Double.TryParse(Text, v) Then
                    If Double.TryParse(MinValue, limite) AndAlso v < limite Then Return False
                    If Double.TryParse(MaxValue, limite) AndAlso v > limite Then Return False
                End If
                Return True
            End Get
        End Property

        Public Function GetErrorMessage() As String
            Dim msg As String = RegularExpressions.RegExp.GetMessage(RegExMsgType)
            If Not String.IsNullOrEmpty(MinValue) OrElse Not String.IsNullOrEmpty(MaxValue) Then msg &= String.Format(" ({0} .. {1})", MinValue, MaxValue)
            Return msg
        End Function
    End Class

End Namespace
