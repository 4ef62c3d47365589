' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Namespace DshEngClass
Public Class DshTrace
End Class
Public Class DshS2F24Response
End Class
Public Class DshRCmdRsp
End Class
Public Class DshS2F42Response
End Class
Public Class DshSpoolList
End Class
Public Class DshSpool
End Class
Public Class DshSpoolRsp
End Class
Public Class DshSpoolRspUnit
End Class
Public Class DshS2F44Response
End Class
Public Class DshLimitList
End Class
Public Class DshLimit
End Class
Public Class DshLimitRspList
End Class
Public Class DshERCmd
End Class
Public Class DshS2F50Response
End Class
Public Class DshCarAction
End Class
Public Class DshCarActionPara
End Class
Public Class DshCar
End Class
Public Class DshCarSlot
End Class
Public Class DshSubst
End Class
Public Class DshCarActionRsp
End Class
Public Class DshS3F18Response
End Class
Public Class TPACT_INFO
End Class
Public Class DshPortGroupAction
End Class
Public Class DshPortAction
End Class
Public Class DshPortAccess
End Class
Public Class DshPortActionRsp
End Class
Public Class DshPortAccessRsp
End Class
Public Class DshPPI
End Class
Public Class DshPP
End Class
Public Class DshFPP
End Class
Public Class TPP_INFO
End Class
Public Class DshStrList
End Class
Public Class DshTermMsg
End Class
Public Class DshTermMultiMsg
End Class
Public Class DshS10F4Response
End Class
Public Class DshS10F6Response
End Class
Public Class TERR_INFO
End Class
Public Class DshS1F16Response
End Class
Public Class DshS1F18Response
End Class
End Namespace
