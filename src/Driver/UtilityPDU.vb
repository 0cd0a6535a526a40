' Turns protocol codes into readable text. Known TPDU types and parameter codes get a name plus
' their two-digit hex value, while any other code is shown as the hex value alone.
Namespace Driver
Friend Class UtilityPDU

    ''' <summary>
    ''' Private constructor: the class holds only shared functions and cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function TPDU_TypeToString(type As TPDU_Types) As String
        Select Case type
            Case TPDU_Types.ConnectionConfirm : Return "Connection Confirm (0x" & CInt(type).ToString("X2") & ")"
            Case TPDU_Types.ConnectionRequest : Return "Connection Request (0x" & CInt(type).ToString("X2") & ")"
            Case TPDU_Types.Data : Return "Data (0x" & CInt(type).ToString("X2") & ")"
            Case Else : Return "0x" & CInt(type).ToString("X2")
        End Select
    End Function

    Public Shared Function PDU_ParameterCodeToString(code As Byte) As String
        Select Case code
            Case PDU_ParameterCode.OpenS7connection : Return "Open S7 connection (0x" & code.ToString("X2") & ")"
            Case PDU_ParameterCode.Read : Return "Read (0x" & code.ToString("X2") & ")"
            Case PDU_ParameterCode.Write : Return "Write (0x" & code.ToString("X2") & ")"
            Case PDU_ParameterCode.SSL : Return "SSL (0x" & code.ToString("X2") & ")"
            Case Else : Return "0x" & code.ToString("X2")
        End Select
    End Function

    Public Shared Function PDU_ErrorCodesToString(errorCode As UInt16) As String
        Dim msg = "Error Code (0x" + errorCode.ToString("X4") + ")"
        ' The resource key is "E" plus four uppercase hex digits, e.g. code &HAB looks up "E00AB".
        ' A missing or empty resource leaves just the code part.
        Dim details = PDU_Error.ResourceManager.GetString("E" + errorCode.ToString("X4"))
        If Not String.IsNullOrEmpty(details) Then msg += " - " + details

        Return msg
    End Function


End Class
End Namespace
