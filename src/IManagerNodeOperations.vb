''' <summary>
''' Operations of a manager tree node: context menu, activation and stored expansion state.
''' </summary>
Public Interface IManagerNodeOperations
    Function GetMenu() As System.Windows.Forms.ContextMenuStrip
    Sub Activate()
    Sub StoreExpandedState(ByVal isExpanded As Boolean)
End Interface
