Namespace Driver
    ''' <summary>
    ''' Specifies S7 protocol area.
    ''' </summary>
    Public Enum ProtocolArea As Byte
        ''' <summary>
        ''' The Input (Ingressi) area.
        ''' </summary>
        Input = &H81

        ''' <summary>
        ''' The Output (Uscite) area.
        ''' </summary>
        Output = &H82

        ''' <summary>
        ''' The Merker (Memoria)area.
        ''' </summary>
        Merker = &H83

        ''' <summary>
        ''' The DataBlock area.
        ''' </summary>
        DataBlock = &H84

        ''' <summary>
        ''' Counters of SIMATIC S7
        ''' </summary>
        Counter = &H1C

        ''' <summary>
        ''' Timers of SIMATIC S7
        ''' </summary>
        Timer = &H1D
    End Enum
End Namespace
