' Orders Variabile objects for sorting by the field last chosen through OrdinaPer, either
' ascending or descending. Compare reads the chosen field from both items and uses that field's
' CompareTo, then flips the sign when the order is descending. The field and the direction live in
' instance state. The shared Default instance carries one such state for every caller that uses
' it.
Namespace Driver
    Class ComparaVariabile
        Implements IComparer(Of Variabile)

        Public Enum TipoComparazione
            Name
            Tipo
            TipoDati
            Sottoscritta
            Attiva
            Indirizzo
            Key
            Description
            RefreshTime
            CurrentRefreshTime
            Bit
            Status
            LastReadTime
            Scalata
        End Enum

        ''' <summary>
        ''' Direction and field start as ascending by Name, and OrdinaPer is the only member that
        ''' changes them.
        ''' </summary>
        Private mAscendente As Boolean = True
        Private mTipoOrdinamento As TipoComparazione = TipoComparazione.Name
        Public Shared ReadOnly [Default] As ComparaVariabile = New ComparaVariabile

        Public ReadOnly Property IsAscending As Boolean
            Get
                Return mAscendente
            End Get
        End Property

        ''' <summary>
        ''' Choosing Key always resets to ascending Key. Choosing the current field again toggles
        ''' the direction, while choosing a different field keeps the current direction. Example:
        ''' from ascending Name, OrdinaPer(Name) gives descending Name, and then OrdinaPer(Bit)
        ''' gives descending Bit.
        ''' </summary>
        Public Sub OrdinaPer(ByVal tipoOrd As TipoComparazione)
            If tipoOrd = TipoComparazione.Key Then
                mAscendente = True
                mTipoOrdinamento = tipoOrd
                Return
            End If

            If mTipoOrdinamento = tipoOrd Then
                mAscendente = Not mAscendente
            Else
                mTipoOrdinamento = tipoOrd
            End If
        End Sub

        Public Function Compare(ByVal first As Variabile, ByVal second As Variabile) As Integer Implements IComparer(Of Variabile).Compare
            Dim ris As Integer
            Select Case mTipoOrdinamento
                Case TipoComparazione.Key
                    ris = first.Key.CompareTo(second.Key)
                Case TipoComparazione.Name
                    ris = first.Name.CompareTo(second.Name)
                Case TipoComparazione.Scalata
                    ris = first.IsScaling.CompareTo(second.IsScaling)
                Case TipoComparazione.Description
                    ris = first.Description.CompareTo(second.Description)
                Case TipoComparazione.Tipo
                    ris = first.Tipo.CompareTo(second.Tipo)
                Case TipoComparazione.TipoDati
                    ris = first.TipoDati.CompareTo(second.TipoDati)
                Case TipoComparazione.Sottoscritta
                    ris = first.Subscribed.CompareTo(second.Subscribed)
                Case TipoComparazione.Attiva
                    ris = first.Attivo.CompareTo(second.Attivo)
                Case TipoComparazione.Indirizzo
                    ris = first.IndirizzoCompare.CompareTo(second.IndirizzoCompare)
                Case TipoComparazione.CurrentRefreshTime
                    ris = first.CurrentRefreshTime.CompareTo(second.CurrentRefreshTime)
                Case TipoComparazione.RefreshTime
                    ris = first.RefreshTime.CompareTo(second.RefreshTime)
                Case TipoComparazione.Bit
                    ris = first.Bit.CompareTo(second.Bit)
                Case TipoComparazione.Status
                    ris = first.Status.CompareTo(second.Status)
                Case TipoComparazione.LastReadTime
                    ris = first.LastReadTime.CompareTo(second.LastReadTime)
            End Select

            If mAscendente Then
                Return ris
            Else
                ' ris - 2*ris equals -ris, so a result of 1 becomes -1 and 0 stays 0, which
                ' reverses the order.
                Return ris - (2 * ris)
            End If
        End Function

    End Class

End Namespace
