Namespace RegularExpressions

    ''' <summary>The input patterns of the text boxes (RegExTextBox2.RegExType / RegExMsgType).</summary>
    Public NotInheritable Class RegExp

        Public Enum Patterns
            nome_task_driver
            ipaddress
            VAR_NAME
            Parameter
            NUMBER
            RealsAndIntegers
        End Enum

        Public Shared Function GetPattern(p As Patterns) As String
            Select Case p
                Case Patterns.nome_task_driver : Return "^[A-Za-z0-9_\-]+$"
                Case Patterns.ipaddress : Return "^((25[0-5]|2[0-4]\d|1?\d?\d)\.){3}(25[0-5]|2[0-4]\d|1?\d?\d)$"
                Case Patterns.VAR_NAME, Patterns.Parameter : Return "^[A-Za-z0-9_\.\[\]]+$"
                Case Patterns.NUMBER : Return "^[-+]?\d+([.,]\d+)?$"
                Case Else : Return "^[-+]?(\d+([.,]\d*)?|[.,]\d+)([eE][-+]?\d+)?$"
            End Select
        End Function

        Public Shared Function GetMessage(p As Patterns) As String
            Select Case p
                Case Patterns.nome_task_driver : Return "Letters, digits, _ and - only"
                Case Patterns.ipaddress : Return "An IP address, e.g. 127.0.0.1"
                Case Patterns.VAR_NAME, Patterns.Parameter : Return "Letters, digits, _ . [ ] only"
                Case Patterns.NUMBER : Return "A number, e.g. 12 or 12.5"
                Case Else : Return "A number, e.g. 12, -0.5 or 1.2E3"
            End Select
        End Function

    End Class

End Namespace
