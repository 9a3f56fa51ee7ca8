''' <summary>
''' The other half of SECommand: the Solid Edge events of the command, hooked when it starts and unhooked when it ends.
''' Activate, Deactivate and Terminate always; Idle (keeps the dialog on top) with a dialog; KeyPress with keyboard
''' events; the mouse's clicks with mouse events.
''' </summary>
Partial Friend Class SECommand

    Private Sub AddAllHandlers(ByVal HasDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
        _SEMouse = _SECommand.Mouse
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If HasDialog Then AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboardEvents Then AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If DoMouseEvents Then AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
    End Sub

    Private Sub RemoveAllHandlers(ByVal HasDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If HasDialog Then RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboardEvents Then RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If DoMouseEvents Then RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
        _SEMouse = Nothing
    End Sub

End Class
