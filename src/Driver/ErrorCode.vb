' Values are set explicitly, so the gaps between groups (3 to 10, 11 to 20) stay fixed.
Namespace Driver
Friend Enum ErrorCode
    NoError = 0
    WrongCPU_Type = 1
    ConnectionError = 2
    IPAdressNotAvailable = 3
    WrongVarFormat = 10
    WrongNumberReceivedBytes = 11
    SendData = 20
    ReadData = 30
    WriteData = 50
End Enum
End Namespace
