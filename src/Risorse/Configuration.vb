Imports System.IO

Namespace Risorse
    ''' <summary>
    ''' Holds the constant, localized constant and definition tables, all read from embedded XML
    ''' resources.
    ''' </summary>
    Public Class Configuration
        Private ReadOnly mConstants As New ConstDS()
        Private ReadOnly mConstantsLoc As New ConstLocDS()
        Private ReadOnly mDefinition As New DefinitionDS


        ''' <summary>Carica i file di configurazione
        Public Sub Load()
            ' Carica Costanti
            Dim sr As New StringReader(Res.Constant)
            ' Each dataset is cleared before ReadXml, so calling Load again replaces the rows
            ' rather than adding to those already read.
            mConstants.Clear()
            mConstants.ReadXml(sr)
            sr.Close()
            ' Carica Costanti Localizate
            sr = New StringReader(Res.ConstantLoc)
            mConstantsLoc.Clear()
            mConstantsLoc.ReadXml(sr)
            sr.Close()
            ' Carica Tabelle Definizioni
            sr = New StringReader(Res.Definition)
            mDefinition.Clear()
            mDefinition.ReadXml(sr)
            sr.Close()
            Landador.UtilityConfig.Config.Load()
        End Sub

        ''' <summary>Restituisce il dataset delle costanti generiche
        Public ReadOnly Property Constants() As ConstDS
            Get
                Return mConstants
            End Get
        End Property
        ''' <summary>Restituisce il dataset delle costanti localizzate
        Public ReadOnly Property ConstantsLoc() As ConstLocDS
            Get
                Return mConstantsLoc
            End Get
        End Property
        ''' <summary>Restituisce il dataset delle definizioni
        Public ReadOnly Property Definition() As DefinitionDS
            Get
                Return mDefinition
            End Get
        End Property
        Public ReadOnly Property Parity() As ConstLocDS.ParityDataTable
            Get
                Return mConstantsLoc.Parity
            End Get
        End Property
        Public ReadOnly Property Views() As ConstLocDS.ViewsDataTable
            Get
                Return mConstantsLoc.Views
            End Get
        End Property
        Public ReadOnly Property TipoConnessione() As ConstLocDS.TipoConnessioneDataTable
            Get
                Return mConstantsLoc.TipoConnessione
            End Get
        End Property
        Public ReadOnly Property Intervals() As ConstLocDS.IntervalsDataTable
            Get
                Return mConstantsLoc.Intervals
            End Get
        End Property
        Public ReadOnly Property SimulationType() As ConstLocDS.SimulationTypeDataTable
            Get
                Return mConstantsLoc.SimulationType
            End Get
        End Property
        Public ReadOnly Property Baudrate() As ConstDS.BaudrateDataTable
            Get
                Return mConstants.Baudrate
            End Get
        End Property
        Public ReadOnly Property VarDataType() As ConstDS.VarDataTypeDataTable
            Get
                Return mConstants.VarDataType
            End Get
        End Property

        ''' <summary>Restituisce il nome a partire dall'ID in una tabella
        ''' con chiave primaria un intero, la chiave deve stare in prima 
        ''' colonna mentre il nome in seconda colonna.
        Public Shared Function GetNomeFromID(ByVal dt As DataTable, ByVal ID As Integer) As String
            ' Needs the integer key in column 0 and the name in column 1. Only the first match is
            ' used; an empty string means no match.
            Dim rows() As DataRow = dt.Select(dt.Columns(0).ColumnName & "=" & ID)
            If rows.Length = 0 Then
                Return String.Empty
            Else
                Return rows(0).Item(1).ToString
            End If
        End Function

        ''' <summary>Restituisce il ID a partire dal nome in una tabella
        ''' con chiave primaria un intero, la chiave deve stare in prima 
        ''' colonna mentre il nome in seconda colonna.
        Public Shared Function GetIDFromNome(ByVal dt As DataTable, ByVal name As String) As Integer
            ' Quotes are doubled for the filter expression, e.g. "a'b" becomes "a''b". Nothing is
            ' searched as an empty name.
            Dim safeName As String = If(name, String.Empty).Replace("'", "''")
            Dim rows() As DataRow = dt.Select(dt.Columns(1).ColumnName & "='" & safeName & "'")
            If rows.Length = 0 Then
                ' -1 means no match; callers must test for it before using the result as an ID.
                Return -1
            Else
                ' CInt throws if the key column holds DBNull or a value that is not numeric.
                Return CInt(rows(0).Item(0))
            End If
        End Function

        ''' <summary>Estrae il nome dell'errore dalle tabelle 
        ''' </summary>
        ''' <param name="protocol">Codice del protocollo</param>
        ''' <param name="mainCode">Errore principale</param>
        ''' <param name="subCode">Errore secondario</param>
        ''' <returns>Stringa dell'errore corrispondente</returns>
        Public Function GetErrorCode(ByVal protocol As Integer, ByVal mainCode As Integer, ByVal subCode As Integer) As String
            ' Argument order follows the method names: main code then protocol here, and protocol,
            ' main code, sub code for SubCodes.
            Dim mainRow As DefinitionDS.MainCodesRow = mDefinition.MainCodes.FindByMainCodeProtocol(mainCode, protocol)
            ' An unknown main code gives a fixed text. A known main code with an unknown sub code
            ' gives the main text alone.
            If mainRow Is Nothing Then Return "Undefined error"
            Dim subRow As DefinitionDS.SubCodesRow = mDefinition.SubCodes.FindByProtocolMainCodeSubCode(protocol, mainCode, subCode)
            If subRow Is Nothing Then Return mainRow.Errors
            Return mainRow.Errors & " - " & subRow.Errors
        End Function

        Public Function TipoDatiFindByIDTipoPLC(ByVal tipoPLC As Integer) As DefinitionDS.TipoDatiRow()
            ' Returns an empty array when no row matches.
            Return DirectCast(mDefinition.TipoDati.Select("IDTipoPLC=" & tipoPLC), DefinitionDS.TipoDatiRow())
        End Function

        Public Function TipoDatiFindByIDTipoPLCIDTipoArea(ByVal tipoPLC As Integer, ByVal area As Integer) As DefinitionDS.TipoDatiRow()
            Return DirectCast(mDefinition.TipoDati.Select("IDTipoPLC=" & tipoPLC & " AND IDArea=" & area), DefinitionDS.TipoDatiRow())
        End Function

    End Class

End Namespace
