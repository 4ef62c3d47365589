''' <summary>
''' The window calls the program makes. SendMessage hands the message to the window's WndProc on
''' its own thread through the engine library, since user32 is not there under Mono.
''' </summary>
Public Class WinAPI
    Public Shared Function SendMessage(ByVal h As IntPtr, ByVal msg As Integer, ByVal wp As Integer, ByVal lp As Integer) As IntPtr
        Return DshEngClass.eng_lib.SendMessage(h, msg, New IntPtr(wp), New IntPtr(lp))
    End Function

    Public Shared Sub CopyMemory(ByVal dst As IntPtr, ByVal src As IntPtr, ByVal len As Integer)
        Dim buf(len - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(src, buf, 0, len)
        Runtime.InteropServices.Marshal.Copy(buf, 0, dst, len)
    End Sub
End Class
