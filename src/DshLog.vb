Imports System.Runtime.InteropServices

''' <summary>
''' Sends each log string as ANSI text in CoTaskMem memory to the window handle given to init_log.
''' </summary>
Public Class DshLog
    Private Shared h As IntPtr
    Public Shared dbg As Integer = 1
    Public Shared dbg_N As Integer = 0
    Private Shared syncObject As New Object

    Public Shared Sub init_log(ByVal h_log As IntPtr)
        h = h_log
    End Sub

    Public Shared Sub log(ByVal str As String)
        ' Setting dbg to 0 turns all logging off.
        If dbg = 0 Then
            Exit Sub
        End If

        ' No lock around SendMessage: the log window's thread already takes the lines one at a
        ' time, and a thread waiting on that window while holding a lock the window's thread
        ' wants would never return.
        Dim buff As IntPtr
        buff = Marshal.StringToCoTaskMemAnsi(str)
        DshEngClass.eng_lib.SendMessage(h, 3001, buff, 0)
        ' The buffer is freed once SendMessage returns, so the receiver must copy the text
        ' while handling the message.
        Marshal.FreeCoTaskMem(buff)
    End Sub

End Class
