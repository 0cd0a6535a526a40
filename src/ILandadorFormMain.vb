' Contract for the main form: stopping, text and date-format refresh, and access to its log
' control.
Imports Landador.Driver
Imports Landador.McLog

Public Interface ILandadorFormMain

    Sub StopRunning()
    Sub SetText()
    ReadOnly Property LogControl() As ILogControl
    Sub UpdateDateTimeFormat()

End Interface
