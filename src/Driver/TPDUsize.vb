' Transport PDU sizes coded as powers of two: &HD is 13, and 2^13 is 8192 octets.
Namespace Driver
    Friend Enum TPDUsize As Byte
        Octets_8192 = &HD
        Octets_4096 = &HC
        Octets_2048 = &HB
        Octets_1024 = &HA
        Octets_0512 = &H9
        Octets_0256 = &H8
        Octets_0128 = &H7
    End Enum
End Namespace
