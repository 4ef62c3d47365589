' Receives SECS messages from the engine's callback, queues them, and runs their handlers on a
' separate worker thread. The io_addr constants name port and process signal numbers. In the poll
' class, poll_event_handler copies each incoming message into CoTaskMem blocks and puts the
' pointer on the shared list mlist. poll_thread takes pointers off that list, rebuilds the message
' and dispatches it by stream and function through do_poll_msg_proc. It then frees the copies.
' start_poll must run before anything is drained, and stop_poll only raises the shared abort_flag.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Threading
Imports DshEngClass

''' <summary>
''' Within each group, a port 2 code is the port 1 code plus 16. For example, X_Port1LoadEnd is 18
''' and X_Port2LoadEnd is 34, and Y_Port1Complete is 50 and Y_Port2Complete is 66.
''' </summary>
Public Class io_addr
	Public Const X_Port1RdyToLoad As UInt16 = 16US
	Public Const X_Port1StartLoad As UInt16 = 17US
	Public Const X_Port1LoadEnd As UInt16 = 18US
	Public Const X_Port1Clamped As UInt16 = 19US
	Public Const X_Port1FoupOpened As UInt16 = 20US
	Public Const X_Port1FoupClosed As UInt16 = 21US
	Public Const X_Port1MovedCarWork As UInt16 = 22US
	Public Const X_Port1MovedCarDst As UInt16 = 23US
	Public Const X_Port1LoadReq As UInt16 = 24US
	' ------------------------------------
	Public Const X_Port2RdyToLoad As UInt16 = 32US
	Public Const X_Port2StartLoad As UInt16 = 33US
	Public Const X_Port2LoadEnd As UInt16 = 34US
	Public Const X_Port2Clamped As UInt16 = 35US
	Public Const X_Port2FoupOpened As UInt16 = 36US
	Public Const X_Port2FoupClosed As UInt16 = 37US
	Public Const X_Port2MovedCarWork As UInt16 = 38US
	Public Const X_Port2MovedCarDst As UInt16 = 39US
	Public Const X_Port2LoadReq As UInt16 = 40US
	' ------------------------------------
	Public Const X_Port1RdyToUnload As UInt16 = 48US
	Public Const X_Port1StartUnload As UInt16 = 49US
	Public Const X_Port1UnloadEnd As UInt16 = 50US
	Public Const X_Port2RdyToUnload As UInt16 = 64US
	Public Const X_Port2StartUnload As UInt16 = 65US
	Public Const X_Port2UnloadEnd As UInt16 = 66US
	' ------------------------------------
	Public Const X_ProcessStart As UInt16 = 80US
	Public Const X_ProcessEnd As UInt16 = 81US
	' ------------------------------------
	Public Const Y_PlcStart As UInt16 = 1US
	Public Const Y_PlcStop As UInt16 = 2US
	' ------------------------------------
	Public Const Y_Port1RdyLoadLamp As UInt16 = 16US
	Public Const Y_Port1RdyToLoad As UInt16 = 17US
	Public Const Y_Port1ToDock As UInt16 = 18US
	Public Const Y_Port1Clamp As UInt16 = 19US
	Public Const Y_Port1FoupOpen As UInt16 = 20US
	Public Const Y_Port1FoupClose As UInt16 = 21US
	Public Const Y_Port1MoveCarWork As UInt16 = 22US
	Public Const Y_Port1MoveCarDst As UInt16 = 23US
	' ------------------------------------
	Public Const Y_Port2RdyLoadLamp As UInt16 = 32US
	Public Const Y_Port2RdyToLoad As UInt16 = 33US
	Public Const Y_Port2ToDock As UInt16 = 34US
	Public Const Y_Port2Clamp As UInt16 = 35US
	Public Const Y_Port2FoupOpen As UInt16 = 36US
	Public Const Y_Port2FoupClose As UInt16 = 37US
	Public Const Y_Port2MoveCarWork As UInt16 = 38US
	Public Const Y_Port2MoveCarDst As UInt16 = 39US
	' ------------------------------------
	Public Const Y_Port1RdyUnloadLamp As UInt16 = 48US
	Public Const Y_Port1Complete As UInt16 = 50US
	Public Const Y_Port2RdyUnloadLamp As UInt16 = 64US
	Public Const Y_Port2Complete As UInt16 = 66US
	' ------------------------------------
	Public Const Y_ProcessStartRdy As UInt16 = 80US
End Class


Public Class poll

	''' <summary>
	''' mlist is the only handoff between the callback and poll_thread, and it carries raw pointers
	''' to POLL_MSG blocks that the receiving side must free.
	''' </summary>
	Public Shared mlist As DshList = New DshList(128)
	Private thr As Thread

	' 受信通知用メッセージループ処理
	Private Shared abort_flag As Integer = 0
	''' <summary>
	''' Anything that invokes this delegate gets its messages queued onto mlist rather than handled
	''' on the calling thread.
	''' </summary>
	Public Shared poll_event As DshCallback.DshMsgPollEventHandler = AddressOf poll_event_handler
	Public fm As formMain = formMain.fm

	Public Sub start_poll()
		' The flag is cleared before the thread starts, so an earlier stop_poll does not end the
		' new loop at once.
		abort_flag = 0
		thr = New Thread(AddressOf poll_thread)
		thr.Start()
	End Sub

	Public Sub stop_poll()
		' The call does not wait for the thread. The loop exits at its next check, after the
		' message in hand is finished, and pointers still in mlist stay queued.
		abort_flag = 1
	End Sub

	''' <summary>
	''' The callback's message is copied into memory this class owns, so the original can be freed
	''' at once. Three blocks are allocated (the POLL_MSG, the DSHMSG and its buffer), and ownership
	''' of all three passes to poll_thread through mlist.
	''' </summary>
	Private Shared Sub poll_event_handler(ByVal trid As UInteger, ByRef mmsg As DSHMSG)
		Dim msg As POLL_MSG = New POLL_MSG
		Dim p_msg As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(msg))
		Dim p_mmsg As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(mmsg))
		Dim alloc_msg As DSHMSG

		alloc_msg = mmsg
		If mmsg.length > 0 Then
			' One extra byte is allocated beyond the payload. For example, a length of 10
			' allocates 11 bytes and copies 10.
			alloc_msg.buffer = Marshal.AllocCoTaskMem(mmsg.length + 1)
			WinAPI.CopyMemory(alloc_msg.buffer, mmsg.buffer, mmsg.length)
		Else
			' A message with no payload carries a zero buffer, and poll_thread tests for zero
			' before freeing it.
			alloc_msg.buffer = IntPtr.Zero
		End If

		msg.trid = trid
		' fDeleteOld is False because the target block is freshly allocated and holds no previous
		' structure.
		Marshal.StructureToPtr(alloc_msg, p_mmsg, False)
		msg.mmsg = p_mmsg
		Marshal.StructureToPtr(msg, p_msg, False)

		mlist.put(p_msg)
		' The engine's own message is released here only when msg_free_mode is off, after its
		' payload has been copied.
		If Not DshEngine.msg_free_mode Then
			DshLib.DshFreeMessage(mmsg)
		End If
	End Sub


	Private Sub poll_thread()
		Dim pmsg As poll.POLL_MSG
		Dim mp As IntPtr
		Dim mmsg As DSHMSG

		' abort_flag is read once per pass, so a stop takes effect between messages and never
		' during one.
		Do Until abort_flag <> 0
			mp = mlist.[get]()
			If mp = IntPtr.Zero Then
				' An empty list is reported as a zero pointer, and the thread then sleeps 10 ms
				' before polling again.
				Thread.Sleep(10)
			Else
				pmsg = Marshal.PtrToStructure(mp, GetType(POLL_MSG))
				mmsg = Marshal.PtrToStructure(pmsg.mmsg, GetType(DSHMSG))
				' The handler runs before the copies are freed, so a handler must not keep
				' mmsg.buffer after it returns.
				do_poll_msg_proc(pmsg.trid, mmsg)
				' The blocks are freed from the inside out: the payload, then the DSHMSG block,
				' then the POLL_MSG block. pmsg already holds the pointer read from mp before mp
				' is released.
				If mmsg.buffer <> IntPtr.Zero Then
					Marshal.FreeCoTaskMem(mmsg.buffer)
				End If
				Marshal.FreeCoTaskMem(pmsg.mmsg)
				Marshal.FreeCoTaskMem(mp)
			End If
		Loop
	End Sub

	''' <summary>
	''' Routes on stream first, then on function. For example, stream 14 function 9 goes to s14f9.
	''' Any pair not listed runs no handler.
	''' </summary>
	Private Sub do_poll_msg_proc(ByVal trid As UInteger, ByRef mmsg As DSHMSG)
		Dim Strm, Func As Integer

		Strm = mmsg.stream
		Func = mmsg.[function]

		Select Case (Strm)

			Case 1
				Select Case (Func)
					Case 15
						s1f15_proc.s1f15(trid, mmsg)
					Case 17
						s1f17_proc.s1f17(trid, mmsg)
				End Select
			Case 2
				Select Case (Func)
					Case 23
						s2f23_proc.s2f23(trid, mmsg)
					Case 41
						s2f41_proc.s2f41(trid, mmsg)
					Case 43
						s2f43_proc.s2f43(trid, mmsg)
					Case 45
						s2f45_proc.s2f45(trid, mmsg)
					Case 49
						s2f49_proc.s2f49(trid, mmsg)
				End Select
			Case 3
				Select Case (Func)
					Case 17
						s3f17_proc.s3f17(trid, mmsg)
					Case 23
						s3f23_proc.s3f23(trid, mmsg)
					Case 25
						s3f25_proc.s3f25(trid, mmsg)
					Case 27
						s3f27_proc.s3f27(trid, mmsg)
					Case 35
						s3f35_proc.s3f35(trid, mmsg)
				End Select
			Case 5
				Select Case (Func)
					' S5F1 is matched but does nothing.
					Case 1
				End Select
			Case 6
				Select Case (Func)
					' S6F1 and S6F11 are matched but do nothing.
					Case 1
					Case 11
				End Select
			Case 7
				Select Case (Func)
					Case 1
						s7f1_proc.s7f1(trid, mmsg)
					Case 3
						s7f3_proc.s7f3(trid, mmsg)
					Case 23
						s7f23_proc.s7f23(trid, mmsg)
				End Select
			Case 10
				Select Case (Func)
					Case 3
						s10f3_proc.s10f3(trid, mmsg)
					Case 5
						s10f5_proc.s10f5(trid, mmsg)
				End Select
			Case 14
				Select Case (Func)
					Case 9
						s14f9_proc.s14f9(trid, mmsg)
					Case 11
						s14f11_proc.s14f11(trid, mmsg)
					Case 19
						s14f19_proc.s14f19(trid, mmsg)
				End Select
			Case 15
				Select Case (Func)
					Case 3
						s15f3_proc.s15f3(trid, mmsg)
					Case 5
						s15f5_proc.s15f5(trid, mmsg)
					Case 13
						s15f13_proc.s15f13(trid, mmsg)
					Case 17
						s15f17_proc.s15f17(trid, mmsg)
				End Select
			Case 16
				Select Case (Func)
					Case 5
						s16f5_proc.s16f5(trid, mmsg)
					Case 11
						s16f11_proc.s16f11(trid, mmsg)
					Case 15
						s16f15_proc.s16f15(trid, mmsg)
					Case 17
						s16f17_proc.s16f17(trid, mmsg)
					Case 27
						s16f27_proc.s16f27(trid, mmsg)
				End Select
		End Select

		If Not DshEngine.msg_free_mode Then
			DshLib.DshFreeMessage(mmsg)
		End If
	End Sub

	Private Sub OutLog(ByVal str As String)
		formMain.fm.OutLog(str + vbLf)
	End Sub

	''' <summary>
	''' This is the layout stored in each mlist entry. mmsg points to a separately allocated DSHMSG
	''' copy.
	''' </summary>
	Structure POLL_MSG
		Public trid As UInteger
		Public mmsg As IntPtr
	End Structure

End Class
