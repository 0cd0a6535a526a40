Namespace Driver
    Friend Enum PDU_ParameterCode As Byte
        'First parameter parameter is always the ParameterCode telling the following ParameterData size
        OpenS7connection = &HF0
        ''' <summary>
        ''' SSL is 0, so an unset PDU_ParameterCode reads as SSL.
        ''' </summary>
        SSL = 0
        Read = 4
        Write = 5
    End Enum
End Namespace
