''' <summary>
''' Manager node for one vibration mode. Activating it makes ModeNo the active mode.
''' </summary>
Friend Class ModeOperations
    Implements IManagerNodeOperations

    Dim Modes As ModeCollection
    ''' <summary>
    ''' The number Activate writes to ActiveModeNo; Mode is the object that keeps this node's
    ''' expanded state.
    ''' </summary>
    Dim ModeNo As Integer
    Dim Mode As Mode
    Public Sub New(ByVal modes As ModeCollection, ByVal modeNo As Integer, ByVal mode As Mode)
        Me.Modes = modes
        Me.ModeNo = modeNo
        Me.Mode = mode
    End Sub

    Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        ' Nothing here means this node offers no context menu.
        Return Nothing
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        Modes.ActiveModeNo = ModeNo
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ' Passes the state to Mode, which keeps it.
        Mode.StoreExpandedState(isExpanded)
    End Sub
End Class
