' Callback signature for removing a dynamic item, given as an IVariable.
Namespace Driver

    Public Delegate Sub RemoveDynamicItemDelegate(ByVal item As IVariable)

End Namespace
