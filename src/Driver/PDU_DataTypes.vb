Namespace Driver
    Friend Enum PDU_DataTypes As Byte
        BOOL = 1
        [BYTE] = 2
        'S7 protocol staff
        Counter = 28 'Also used by TIME... Read\ComparingParameters.xls for more info
        Timer = 29
    End Enum
End Namespace
