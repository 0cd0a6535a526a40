Namespace RegularExpressions

    ''' <summary>The kinds of input of the text boxes (RegExTextBox2.RegExType / RegExMsgType) and their messages.</summary>
    Public NotInheritable Class RegExp

        ''' <summary>
        ''' Members take the values 0 to 5 in this order, so a member inserted above another changes
        ''' that one's number.
        ''' </summary>
        Public Enum Patterns
            nome_task_driver
            ipaddress
            VAR_NAME
            Parameter
            NUMBER
            RealsAndIntegers
        End Enum

        ''' <summary>
        ''' VAR_NAME and Parameter share one message; RealsAndIntegers and any number outside the
        ''' enum fall to Case Else, the signed form with an exponent.
        ''' </summary>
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
