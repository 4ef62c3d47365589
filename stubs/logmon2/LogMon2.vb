' Stand-in for the HSMS log monitor logmon2.exe: shows the address given on its command line until closed.
Module LogMon2
    Sub Main(ByVal args As String())
        Dim f As New Form With {.Text = "logmon2 (stand-in)", .Width = 360, .Height = 120}
        f.Controls.Add(New Label With {.Text = "HSMS log monitor: " & String.Join(" ", args), .Dock = DockStyle.Fill})
        Application.Run(f)
    End Sub
End Module
