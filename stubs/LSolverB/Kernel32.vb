' Stand-in for AttachConsole of the Windows kernel32.dll, which does not exist here. Console
' output already reaches the terminal the program was started from, so there is nothing to
' attach and the call reports success.
Public Module Kernel32

    Public Function AttachConsole(ByVal dwProcessId As Integer) As Boolean
        Return True
    End Function

End Module
