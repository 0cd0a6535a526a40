Imports Landador.Extensions
Imports Landador.Utils

''' <summary>
''' Rappresenta il codice di installazione per il prodotto
''' </summary>
Class InstallationCode
    Private ReadOnly mInstallationCodeString As String
    Private ReadOnly mApplicationID, mHardwareID As String
    Private ReadOnly mMajorVersion, mMinorVersion As Integer
    Private ReadOnly mComputerType As HardwareInfo.Platforms = 0
    Friend mCodice() As Byte

    ''' <summary>
    ''' Identificativo del computer su cui è stato ricavato il codice
    ''' </summary>
    ReadOnly Property ComputerType() As HardwareInfo.Platforms
        Get
            Return Me.mComputerType
        End Get
    End Property

    ''' <summary>
    ''' Versione del prodotto
    ''' </summary>
    ReadOnly Property MajorVersion() As Integer
        Get
            Return Me.mMajorVersion
        End Get
    End Property

    ''' <summary>
    ''' Versione del prodotto
    ''' </summary>
    ReadOnly Property MinorVersion() As Integer
        Get
            Return Me.mMinorVersion
        End Get
    End Property

    ''' <summary>
    ''' ID Hardware del computer a cui e' registrato il prodotto
    ''' </summary>
    ReadOnly Property HardwareID() As String
        Get
            Return Me.mHardwareID
        End Get
    End Property

    ''' <summary>
    ''' ID Applicazione
    ''' </summary>
    ReadOnly Property ApplicationID() As String
        Get
            Return Me.mApplicationID
        End Get
    End Property

    ''' <summary>
    ''' Rappresentazione in linea del codice di installazione
    ''' </summary>
    ReadOnly Property InstallationCodeString() As String
        Get
            Return Me.mInstallationCodeString
        End Get
    End Property

    ''' <summary>
    ''' Inizializza chiave con codice passato
    ''' </summary>
    Sub New(ByVal installationCodeString As String)
        ' Salva la stringa
        Me.mInstallationCodeString = installationCodeString
        ' Prova a creare il codice dalla stringa
        Dim tmp As Byte() = Nothing
        ' Empty or whitespace text, or a failed decode, leaves every field in the reset state
        ' below.
        If installationCodeString.IsNotEmptyOrWhiteSpace Then
            tmp = Base32.Base32ToBytes(Base32.TogliSeparatore(installationCodeString))
        End If
        If tmp IsNot Nothing Then
            ' Decodifica
            mCodice = tmp
            ' The first 8 decoded characters are the application ID and the next 8 are the
            ' hardware ID.
            mApplicationID = Left(Base32.BytesToString(tmp), 8)
            mHardwareID = Mid(Base32.BytesToString(tmp), 9, 8)
            ' The last two bytes hold platform and major version (high and low nibble of b1) and
            ' minor version. With 8+8+2 = 18 payload bytes, 18+2 = 20 is already a multiple of 5,
            ' so no zero padding falls here.
            Dim b1 As Byte = tmp(tmp.Length - 2)
            Me.mMajorVersion = b1 And &H0FS
            Me.mMinorVersion = tmp(tmp.Length - 1)
            ' Platform values of 6 or more fall back to 0.
            If ((b1) >> 4) < 6 Then
                Me.mComputerType = (b1) >> 4
            Else
                Me.mComputerType = 0
            End If
        Else
            ' Azzeramento
            mCodice = Nothing
            mApplicationID = String.Empty
            ' -1 versions mark an undecodable code.
            mMajorVersion = -1
            mMinorVersion = -1
            mHardwareID = String.Empty
            Me.mComputerType = 0
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Comparazione
    ''' </summary>
    Public Shared Operator <>(ByVal ic1 As InstallationCode, ByVal ic2 As InstallationCode) As Boolean
        ' Confronto con <>
        Return Not (ic1 = ic2)
    End Operator

    ''' <summary>
    ''' Comparazione
    ''' </summary>
    Public Shared Operator =(ByVal ic1 As InstallationCode, ByVal ic2 As InstallationCode) As Boolean
        ' Confronto del codice
        If (ic1.mCodice IsNot Nothing) AndAlso (ic2.mCodice IsNot Nothing) Then
            Dim res As Boolean = False
            If ic1.mCodice.Length = ic2.mCodice.Length Then
                res = True
                For I As Integer = 0 To ic1.mCodice.Length - 1
                    ' And does not short-circuit, so every byte is compared.
                    res = res And (ic1.mCodice(I) = ic2.mCodice(I))
                Next
            End If
            Return res
        ElseIf (ic1.mCodice Is Nothing) AndAlso (ic2.mCodice Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Operator

End Class
