Imports Landador.Driver

Namespace Driver
'Delegate per aggiungere un item senza utilizzare la proprietà
Public Delegate Function AddDynamicItemDelegate(ByVal item As String) As IVariable

Public Interface IParentObject
    ReadOnly Property ItemID() As String
    ''' <summary>
    ''' newVal is ByRef, so the implementer can change the value the caller sees.
    ''' </summary>
    Function WriteVarInternal(ByVal var As VarInternal, ByRef newVal As Object) As Boolean

End Interface

End Namespace
