Option Strict Off
Option Explicit On

Imports DshEngClass

Module s14f19_proc
	Public SV_OPT As Integer = 1
	Public s14f19_flag As Integer = 0

	' S14F19 : L,5 <DATAID> <OPID> <OBJSPEC> <SVCNAME> L,n <L,2 SPNAME SPVAL>
	Public Structure TGSV_PARA
		Public spname As String
		Public spval As SecsItem
	End Structure

	Public Structure TS14F19_INFO
		Public dataid As String
		Public opid As String
		Public objspec As String
		Public svcname As String
		Public para_count As Integer
		Public para() As TGSV_PARA
	End Structure

	Private Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	''' <summary>
	''' An S14F19 passed in by poll is handled as a generic service request.
	''' </summary>
	Public Sub s14f19(ByVal trid As UInteger, ByRef smsg As DSHMSG)
		s14f19_GEN(trid, smsg)
	End Sub

	''' <summary>
	''' Answers S14F20: L,2 L,n <L,2 SPNAME SPVAL> (the parameters as received) L,2 <SVCACK> L,p
	''' <L,2 ERRCODE ERRTEXT>. SVCACK comes from setting 17; a decode error gives code 5 with one
	''' error, code 5, and no parameters.
	''' </summary>
	Public Sub s14f19_GEN(ByVal trid As UInteger, ByRef smsg As DSHMSG)
		Dim info As New TS14F19_INFO
		Dim b As SecsItem
		Dim rcode As Integer
		Dim plist As New List(Of SecsItem)
		Dim elist As New List(Of SecsItem)

		OutLog(" S14F19 : Generic Service Request")
		Try
			b = SecsItem.FromMsg(smsg)
			If b Is Nothing OrElse b.fmt <> SecsItem.F_L OrElse b.Count <> 5 OrElse b(4).fmt <> SecsItem.F_L Then Throw New FormatException()
			info.dataid = b(0).ToString()
			info.opid = b(1).Str()
			info.objspec = b(2).Str()
			info.svcname = b(3).Str()
			info.para_count = b(4).Count
			ReDim info.para(info.para_count - 1)
			For i As Integer = 0 To info.para_count - 1
				If b(4)(i).fmt <> SecsItem.F_L OrElse b(4)(i).Count <> 2 Then Throw New FormatException()
				info.para(i).spname = b(4)(i)(0).Str()
				info.para(i).spval = b(4)(i)(1)
				plist.Add(b(4)(i))
			Next i
			disp_s14f19_GEN(info)
			rcode = formAckSet.get_ack_data(17)
		Catch ex As FormatException
			OutLog(" !! S14F19 decode error")
			rcode = 5
			plist.Clear()
			elist.Add(SecsItem.L(SecsItem.N(SecsItem.F_U2, 5), SecsItem.A("decode error")))
		End Try
		DshEngine.cur.reply(trid, 14, 20, SecsItem.L(SecsItem.L(plist.ToArray()), SecsItem.L(SecsItem.U1(rcode), SecsItem.L(elist.ToArray()))))
	End Sub

	Private Sub disp_s14f19_GEN(ByRef info As TS14F19_INFO)
		OutLog("*----- S14F19 content ------------*")
		OutLog("  dataid  = " & info.dataid)
		OutLog("  opid    = " & info.opid)
		OutLog("  objspec = " & info.objspec)
		OutLog("  svcname = " & info.svcname)
		OutLog("  para count = " & info.para_count.ToString)
		For i As Integer = 0 To info.para_count - 1
			disp_s14f19_para(i, info.para(i))
		Next i
		OutLog("")
	End Sub

	Private Sub disp_s14f19_para(ByVal i As Integer, ByRef pinfo As TGSV_PARA)
		OutLog("    " & i.ToString & ". spname = " & pinfo.spname)
		OutLog("       spval  = " & pinfo.spval.ToString())
	End Sub

End Module
