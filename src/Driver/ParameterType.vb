' Parameter codes for a transport connection request: maximum TPDU size, calling TSAP and called
' TSAP.
Namespace Driver
    Friend Enum ParameterType As Byte
        TPDUSize = &HC0
        TSAP_IDcallingTSAP = &HC1
        TSAP_IDcalledTSAP = &HC2
    End Enum
End Namespace
