Imports System.Collections.ObjectModel

Namespace Modbus
    ''' <summary>
    ''' Carries one log message with its McLog.TipoLog level. ModbusSlaves passes the same instance
    ''' on, so a handler of the collection's Log gets the slave's own arguments.
    ''' </summary>
    Public Class LogEventArgs
        Inherits EventArgs

        Public Sub New(message As String, type As McLog.TipoLog)
            Me.Message = message
            Me.Type = type
        End Sub

        Public ReadOnly Property Message As String
        Public ReadOnly Property Type As McLog.TipoLog
    End Class

    ''' <summary>
    ''' Gli slave del progetto. Rilancia il Log di ogni slave contenuto (agganciato in Add/Insert,
    ''' quindi anche in deserializzazione); Clear ferma gli slave.
    ''' </summary>
    Public Class ModbusSlaves
        Inherits Collection(Of ModbusSlave)

        ''' <summary>
        ''' Raised for each Log of a contained slave, with that slave as sender, so one handler on
        ''' the collection covers every slave.
        ''' </summary>
        Public Event Log As EventHandler(Of LogEventArgs)

        Default Public Overloads ReadOnly Property Item(name As String) As ModbusSlave
            Get
                ' First slave whose name matches, or Nothing if none does; with duplicate names
                ' the later slaves cannot be reached this way.
                Return Me.FirstOrDefault(Function(s) s.Name = name)
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As ModbusSlave)
            ' Add goes through InsertItem as well, so every way of adding a slave hooks its Log.
            MyBase.InsertItem(index, item)
            AddHandler item.Log, AddressOf slave_Log
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            ' Detached before the base removal, because afterwards Me(index) is no longer this
            ' slave.
            RemoveHandler Me(index).Log, AddressOf slave_Log
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            ' Each slave is disconnected and unhooked first; the base ClearItems must come last,
            ' since it empties the list being walked.
            For Each s In Me
                s.Disconnect()
                RemoveHandler s.Log, AddressOf slave_Log
            Next
            MyBase.ClearItems()
        End Sub

        Private Sub slave_Log(sender As Object, e As LogEventArgs)
            RaiseEvent Log(sender, e)
        End Sub
    End Class
End Namespace
