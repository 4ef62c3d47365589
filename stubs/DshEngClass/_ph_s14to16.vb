' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Namespace DshEngClass
Public Class DshCj
End Class
Public Class DshS14Rsp
End Class
Public Class DshS14F10Response
End Class
Public Class DshS14F12Response
End Class
Public Class DshTextList
End Class
Public Class DshMaterialOutSpec
End Class
Public Class DshMaterialOutStatus
End Class
Public Class DshPauseEvent
End Class
Public Class DshProcControlSpec
End Class
Public Class DshPrjStateList
End Class
Public Class DshCjCmd
End Class
Public Class DshS16F27Rsp
End Class
Public Class DshS15Rsp
End Class
Public Class DshRcpS15F18Rsp
End Class
Public Class DshPrjCmd
End Class
Public Class DshPrj
End Class
Public Class DshMultiPrj
End Class
Public Class DshPrjIdList
End Class
Public Class DshS16Rsp
End Class
Public Class DshS16MultiPrjRsp
End Class
End Namespace
