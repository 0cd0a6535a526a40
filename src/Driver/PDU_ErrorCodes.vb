' Error codes a PDU reply can report, held as 16-bit values.
Namespace Driver
    Friend Enum PDU_ErrorCodes As UInt16
        NoError = 0
        NoPeripheral = 1
        'No peripheral available('Nessuna connessione a risorsa')
        DataNotAvailable1 = 3
        ''' <summary>
        ''' Values 5, 7 and 10 match those in PDU_DataErrorCodes.
        ''' </summary>
        AddressExceeds = 5
        BitBlockLength = 6
        BadWriteDataSize = 7
        DataNotAvailable2 = 10
    End Enum
End Namespace
