''' <summary>A list of ids with their names (the CEs or the alarms that the windows offer).</summary>
Public Class DshIdList
    Public count As Integer = 0
    Public id_list As UInteger()
    Public name_list As String()

    Public Sub New(ByVal size As Integer, ByVal a As Integer, ByVal b As Integer)
        ReDim id_list(Math.Max(size, 1) - 1)
        ReDim name_list(Math.Max(size, 1) - 1)
    End Sub

    Public Sub add(ByVal id As UInteger, ByVal name As String)
        If count > id_list.Length - 1 Then
            ReDim Preserve id_list(count * 2)
            ReDim Preserve name_list(count * 2)
        End If
        id_list(count) = id
        name_list(count) = name
        count += 1
    End Sub
End Class

''' <summary>Fills the CE and alarm lists from ceid.csv and alid.csv beside the program (id,name).</summary>
Public Class setup_id_list
    Public Shared Sub setup_ce_list(ByVal list As DshIdList)
        read_csv("ceid.csv", list)
    End Sub

    Public Shared Sub setup_al_list(ByVal list As DshIdList)
        read_csv("alid.csv", list)
    End Sub

    Private Shared Sub read_csv(ByVal file As String, ByVal list As DshIdList)
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)
        If Not IO.File.Exists(path) Then
            DshLog.log(" !! " & file & " not found" & vbLf)
            Exit Sub
        End If
        For Each line As String In IO.File.ReadAllLines(path).Skip(1)
            Dim f As String() = line.Split(","c)
            Dim id As UInteger
            If f.Length >= 2 AndAlso UInteger.TryParse(f(0), id) Then list.add(id, f(1).Trim())
        Next
    End Sub
End Class
