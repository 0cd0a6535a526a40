Namespace Driver
    ''' <summary>
    ''' Every value lies between 5 and 15, so each fits in four bits.
    ''' </summary>
    Friend Enum TPDU_Types As Byte
        'TPDU Code
        ConnectionRequest = 14
        ConnectionConfirm = 13
        Data = 15
        DataAck = 6
        Reject = 5
        [Error] = 7
    End Enum
End Namespace
