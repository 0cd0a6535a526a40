Namespace Driver

    ''' <summary>
    ''' Tipi item base quelli usati dall'applicazione Soft++ e dalla libreria S7.
    ''' Purtroppo i nomi sono già diversi dalle due basi.
    ''' Non ha senso e ogni modifica comporta una modifica distruttiva in DB
    ''' </summary>
    Public Enum ProtocolDataType
        ''' <summary>
        ''' Members take implicit consecutive values from 0, so inserting or reordering shifts every
        ''' later number stored in the DB; add new members only at the end.
        ''' </summary>
        TYPE_BOOL = 0
        TYPE_BYTE
        TYPE_INT
        TYPE_WORD
        TYPE_DINT
        TYPE_DWORD
        TYPE_REAL
        TYPE_TIME
        TYPE_S5TIME
        TYPE_BCD
        TYPE_CHAR
        TYPE_STRING
        TYPE_DATE
        TYPE_TIME_OF_DAY
        TYPE_DATE_AND_TIME
        TYPE_ARRAY_BYTE
        TYPE_ARRAY_INT
        TYPE_ARRAY_WORD
        TYPE_ARRAY_DINT
        TYPE_ARRAY_DWORD
        TYPE_ARRAY_REAL
        ''' <summary>
        ''' TYPE_SINT is 21; newer scalar types come after the older arrays, so the list is not
        ''' grouped by kind.
        ''' </summary>
        TYPE_SINT
        TYPE_USINT
        TYPE_UINT
        TYPE_UDINT
        TYPE_LINT
        TYPE_LWORD
        TYPE_ULINT
        TYPE_LREAL
        TYPE_LTIME
        TYPE_LTIME_OF_DAY
        TYPE_DATE_AND_LTIME
        TYPE_DTL
        TYPE_WCHAR
        TYPE_WSTRING
        'Array of s7lib
        TYPE_ARRAY_SINT
        TYPE_ARRAY_USINT
        TYPE_ARRAY_UINT
        TYPE_ARRAY_UDINT
        TYPE_ARRAY_LINT
        TYPE_ARRAY_LWORD
        TYPE_ARRAY_ULINT
        TYPE_ARRAY_LREAL
        ' Types named by the S7 import (frmImportS7); appended, so the stored values above stay.
        BIT_BIT
        BIT_BIT_OLD
        BIT_BIT_LM
        BIT_BIT_LM_OLD
        BIT_ARRAY
        BIT_ARRAY_LM
        BIT_ARRAY_LM_OLD
        TYPE_ARRAY
        TYPE_ARRAY_OF_DEFINED_STRUCT
        TYPE_STRUCT
    End Enum

End Namespace
