Namespace McLog

    ''' <summary>The log tab: one list row per line (time, type, message), the newest at the bottom.</summary>
    Public Class LoggerControl
        Inherits UserControl
        Implements ILogControl

        ''' <summary>
        ''' Cap on the list length: AddLine removes the oldest row once the count passes this, so
        ''' the list never holds more than 1000 rows.
        ''' </summary>
        Private Const MAX_RIGHE As Integer = 1000
        ''' <summary>
        ''' OwnerDraw is on so that DrawColumnHeader can paint the headers in HeaderBackColor; the
        ''' item and subitem handlers below hand all other drawing back to the system.
        ''' </summary>
        Private WithEvents lv As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .OwnerDraw = True}
        Private mHeaderBackColor As Color = SystemColors.Control

        Public Sub New()
            lv.Columns.Add("Time", 150)
            lv.Columns.Add("Type", 80)
            lv.Columns.Add("Message", 800)
            Controls.Add(lv)
            ' The handle binds the control to this thread, so lines from other threads are invoked on it even before the Log tab is shown.
            CreateHandle()
        End Sub

        Public Property ColumnsWidth As List(Of Integer) Implements ILogControl.ColumnsWidth
            Get
                ' Returns a new list of the current widths in column order: Time, Type, Message.
                Return lv.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Width).ToList()
            End Get
            Set(value As List(Of Integer))
                ' Only the shorter of the two lengths is applied: a list of two widths sets Time
                ' and Type and leaves Message as it is, and any entries past the third are
                ' ignored.
                For i As Integer = 0 To Math.Min(value.Count, lv.Columns.Count) - 1
                    lv.Columns(i).Width = value(i)
                Next
            End Set
        End Property

        Public Property HeaderBackColor As Color Implements ILogControl.HeaderBackColor
            Get
                Return mHeaderBackColor
            End Get
            Set(value As Color)
                mHeaderBackColor = value
                ' The headers are painted only in lv_DrawColumnHeader, so they must be redrawn to
                ' show the new color.
                lv.Invalidate()
            End Set
        End Property

        ''' <summary>Called by Log from any thread; the row is added on the control's thread.</summary>
        Public Sub AddLine(ora As String, tipo As TipoLog, testo As String) Implements ILogControl.AddLine
            ' A line that arrives while or after the control is destroyed is dropped instead of
            ' being posted to a handle that is going away.
            If IsDisposed OrElse Disposing Then Return
            If InvokeRequired Then
                ' BeginInvoke posts the call and returns at once, so the logging thread never
                ' waits for the UI; the posted call enters AddLine again on the control's thread,
                ' where InvokeRequired is False.
                BeginInvoke(New Action(Of String, TipoLog, String)(AddressOf AddLine), ora, tipo, testo)
                Return
            End If
            Dim item As ListViewItem = lv.Items.Add(ora)
            item.SubItems.Add(tipo.ToString())
            item.SubItems.Add(testo)
            ' Only Error and Exception rows turn red; all others keep the list's default color.
            If tipo = TipoLog.Error OrElse tipo = TipoLog.Exception Then item.ForeColor = Color.Red
            ' The row is removed after the add, so when row 1001 arrives the oldest row at the top
            ' is dropped and 1000 remain.
            If lv.Items.Count > MAX_RIGHE Then lv.Items.RemoveAt(0)
            ' Scrolls the list so the new bottom row is visible.
            item.EnsureVisible()
        End Sub

        Private Sub lv_DrawColumnHeader(sender As Object, e As DrawListViewColumnHeaderEventArgs) Handles lv.DrawColumnHeader
            Using b As New SolidBrush(mHeaderBackColor)
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, e.Header.Text, lv.Font, e.Bounds, lv.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
        End Sub

        Private Sub lv_DrawItem(sender As Object, e As DrawListViewItemEventArgs) Handles lv.DrawItem
            ' With OwnerDraw on, rows are not painted unless this is set; DrawDefault lets the
            ' system paint them, so the red ForeColor of error rows still shows.
            e.DrawDefault = True
        End Sub

        Private Sub lv_DrawSubItem(sender As Object, e As DrawListViewSubItemEventArgs) Handles lv.DrawSubItem
            e.DrawDefault = True
        End Sub

    End Class

End Namespace
