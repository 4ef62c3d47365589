' Holds unmanaged pointers in a fixed-size first-in, first-out ring. put stores at pptr, get takes
' the oldest from gptr, and count tracks how many are held, all under one lock. clear, which
' finalize calls, releases any pointers still held with Marshal.FreeCoTaskMem, so stored pointers
' must be CoTaskMem allocations.
Imports System.Runtime.InteropServices

Public Class DshList
    Private size As Integer
    Private count As Integer = 0
    Private list As IntPtr()
    Private pptr As Integer = 0
    Private gptr As Integer = 0

    Private syncObject As New Object

    Public Sub New(ByVal size As Integer)
        Me.size = size
        ReDim Preserve list(size - 1)
    End Sub

    Protected Overrides Sub finalize()
        clear()
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Returns 0 when the pointer is stored and -1 when the ring already holds size entries, so a
    ''' full ring never overwrites.
    ''' </summary>
    Public Function put(ByVal ptr As IntPtr) As Integer
        Dim rc As Integer = 0

        SyncLock (syncObject)
            If count < size Then
                ' The index wraps before the write. With size 3, after three puts and one get, the
                ' next put writes list(0).
                If pptr >= size Then
                    pptr = 0
                End If

                list(pptr) = ptr
                pptr += 1
                count += 1
            Else
                rc = -1
            End If
        End SyncLock

        Return rc
    End Function

    ''' <summary>
    ''' Returns IntPtr.Zero when empty, and a caller cannot tell this from a stored zero pointer.
    ''' </summary>
    Public Function [get]() As IntPtr
        Dim p As IntPtr = IntPtr.Zero

        SyncLock (syncObject)
            If count > 0 Then
                If gptr >= size Then
                    gptr = 0
                End If

                p = list(gptr)
                gptr += 1
                count -= 1
            End If
        End SyncLock

        Return p
    End Function

    Public Sub clear()
        Do While count > 0
            Dim p As IntPtr = [get]()
            If p <> IntPtr.Zero Then
                Marshal.FreeCoTaskMem(p)
            End If
        Loop
    End Sub

End Class
