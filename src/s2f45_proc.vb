Imports DshEngClass
Class s2f45_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

End Class
