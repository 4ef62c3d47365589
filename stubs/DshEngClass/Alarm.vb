' Stand-in for the engine library's DshAlarm: an alarm of equip.cnf's AL table, set or cleared with S5F1.
Namespace DshEngClass

    Public Class DshAlarm
        Inherits DshIdObj
        Public alid As UInteger
        Public altx As String = ""
        Public alcd As Byte
        ''' <summary>1 while the alarm is set, 0 while cleared (kept in table "AL_ON").</summary>
        Public on_off As Integer

        Public Sub New(ByVal alid As UInteger)
            MyBase.New("AL", alid)
            Me.alid = alid
            altx = name
            If links.Count > 0 Then alcd = CByte(links(0) And &H7FUI)
            Dim st As Object = Nothing
            SyncLock DshStore.sync
                DshStore.table("AL_ON").TryGetValue(alid.ToString(), st)
            End SyncLock
            If st IsNot Nothing Then on_off = CInt(st)
            If on_off <> 0 Then alcd = alcd Or CByte(&H80)
        End Sub

        ''' <summary>Sets (on_off 1) or clears (0) the alarm and sends S5F1 as DshEngine.send_msg does.</summary>
        Public Function send(ByVal on_off As Integer, ByVal block As Boolean, ByVal callback As Action(Of Integer, SecsItem)) As Integer
            Dim eng = DshEngine.cur
            If eng Is Nothing Then Return -1
            Me.on_off = If(on_off <> 0, 1, 0)
            alcd = CByte((alcd And &H7F) Or If(Me.on_off = 1, &H80, 0))
            SyncLock DshStore.sync
                DshStore.table("AL_ON")(alid.ToString()) = Me.on_off
            End SyncLock
            Dim body = SecsItem.L(SecsItem.Bin(alcd), SecsItem.U4(alid), SecsItem.A(altx))
            Return eng.send_msg(5, 1, body, True, block, Nothing, callback)
        End Function
    End Class

End Namespace
