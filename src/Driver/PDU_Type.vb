Namespace Driver
    ''' <summary>
    ''' Type1 is a job request and Type7 carries its acknowledgement data.
    ''' </summary>
    Friend Enum PDU_Type As Byte
        ''' <summary>
        ''' Job request
        ''' </summary>
        Type1 = 1
        Type2 = 2
        Type3 = 3
        ''' <summary>
        ''' Ack data
        ''' </summary>
        Type7 = 7
    End Enum
End Namespace
