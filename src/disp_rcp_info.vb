Option Explicit On

Class disp_rcp_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	Shared Sub disp_DshRecipeNameAction(ByRef info As DshEngClass.DshRecipeNameAction)
		OutLog("----- DshRecipeNameAction Class - S15F3 -----")
		OutLog("    rmnsspec = " + Convert.ToString(info.rmnsspec))
		OutLog("    rmnscmd  = " + info.rmnscmd.ToString)
		OutLog("")
	End Sub

	Shared Sub disp_DshRecipeRename(ByRef info As DshEngClass.DshRecipeRename)
		OutLog("----- DshRecipeRename Class - S15F5 -----")
		OutLog("    rmnsspec = " + Convert.ToString(info.rmnsspec))
		OutLog("    rmnewns  = " + Convert.ToString(info.rmnewns))
		OutLog("")
	End Sub

	''' <summary>
	''' Writes the recipe, then each attribute as name and value text, then the body.
	''' </summary>
	Shared Sub disp_DshRecipe(ByRef info As DshEngClass.DshRecipe)
		Dim i As Integer

		OutLog("----- DshRecipe Class Information -----")
		OutLog("    dataid     = " + info.dataid.ToString)
		OutLog("    rcpupdt    = " + info.rcpupdt.ToString)
		OutLog("    rcpid      = " + Convert.ToString(info.rcpid))
		OutLog("    attr_count = " + info.attr_count.ToString)
		For i = 0 To info.attr_count - 1
			OutLog("      " + i.ToString + ". " + info.attr_name(i) + " = " + info.attr_value(i))
		Next i
		OutLog("    rcpbody    = " + Convert.ToString(info.rcpbody))
		OutLog("")
	End Sub

	Shared Sub disp_DshRecipeRetrieve(ByRef info As DshEngClass.DshRecipeRetrieve)
		OutLog("----- DshRecipeRetrieve Class - S15F17 -----")
		OutLog("    rcpid      = " + Convert.ToString(info.rcpid))
		OutLog("    rcpseccode = " + info.rcpseccode.ToString)
		OutLog("")
	End Sub

End Class
