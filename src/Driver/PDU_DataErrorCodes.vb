Namespace Driver
    Friend Enum PDU_DataErrorCodes As Byte
        ''' <summary>
        ''' NoError is 0xFF, not zero; zero here means ExpectResponse instead.
        ''' </summary>
        NoError = &HFF
        ItemNotAvailable = &HA
        'Data not avaliable('Dati non disponibili')
        ExpectResponse = 0
        AddressOutOfRange = &H5
        'Address out of range
        WriteDataSizeMismatch = &H7
        'Write data size mismatch('Dimensione scrittura dati non corretta')
    End Enum
End Namespace
