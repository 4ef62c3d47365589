Imports System.Threading

''' <summary>
''' Runs the program as it joins itself: one formMain on a UI thread of its own, in a fresh working
''' folder, its engine under a copy of dsheng4 on a free port, and the host stand-in connected to it.
''' Message boxes are closed as they open; boxes counts them.
''' </summary>
Public Class Rig
    Private Shared m As formMain
    Private Shared pump As Control
    Public Shared host As HostLink
    Public Shared boxes As Integer = 0
    Public Shared work_dir As String
    Public Shared port As Integer

    Public Shared ReadOnly Property main As formMain
        Get
            If m Is Nothing Then setup()
            Return m
        End Get
    End Property

    Private Shared Sub setup()
        work_dir = IO.Path.Combine(IO.Path.GetTempPath(), "eng4test_" & Process.GetCurrentProcess().Id)
        Dim root As String = IO.Path.Combine(work_dir, "root")
        Dim cnf As String = IO.Path.Combine(root, "dsheng4", "cnf")
        IO.Directory.CreateDirectory(cnf)
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim src As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dsheng4", "cnf")
        IO.File.WriteAllText(IO.Path.Combine(cnf, "comm.def"), IO.File.ReadAllText(IO.Path.Combine(src, "comm.def")).Replace("PORT=5000", "PORT=" & port))
        IO.File.Copy(IO.Path.Combine(src, "equip.cnf"), IO.Path.Combine(cnf, "equip.cnf"), True)
        Environment.SetEnvironmentVariable("DSHENG_ROOT", root)
        Environment.CurrentDirectory = work_dir
        IO.File.WriteAllText("backup.txt", "1")
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Dim dismiss As New Windows.Forms.Timer With {.Interval = 200}
                                AddHandler dismiss.Tick, Sub()
                                                             For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                                 If f.GetType().Name.Contains("MessageBox") Then
                                                                     boxes += 1
                                                                     f.Close()
                                                                 End If
                                                             Next
                                                         End Sub
                                dismiss.Start()
                                pump = New Control
                                pump.CreateControl()
                                m = New formMain
                                m.Show()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    Public Shared Sub ui(ByVal a As Action)
        If m Is Nothing Then setup()
        pump.Invoke(a)
    End Sub

    Public Shared Function ui(Of T)(ByVal f As Func(Of T)) As T
        If m Is Nothing Then setup()
        Return CType(pump.Invoke(f), T)
    End Function

    ''' <summary>A control of formMain by name (for those its designer keeps Private).</summary>
    Public Shared Function ctl(ByVal name As String) As Control
        Return ui(Function() main.Controls.Find(name, True)(0))
    End Function

    ''' <summary>The colour of one of formMain's lamps, by name.</summary>
    Public Shared Function lamp(ByVal name As String) As Drawing.Color
        Return ui(Function() ctl(name).BackColor)
    End Function

    ''' <summary>Sends SxFy from the host (engine started) and gives the reply's body; mark is the log position before it.</summary>
    Public Shared Function ask(ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem, Optional ByRef mark As Integer = 0) As SecsItem
        start_engine()
        mark = log_mark()
        Dim r As HostMsg = host.send(s, f, body)
        Assert.IsNotNull(r, "reply to S" & s & "F" & f)
        Assert.AreEqual(f + 1, r.f)
        Return r.body
    End Function

    Public Shared Sub click(ByVal b As Control)
        ui(Sub() CType(b, Button).PerformClick())
    End Sub

    ''' <summary>Clicks ｴﾝｼﾞﾝ開始 unless the engine runs, connects the host and waits for the GEM lamp.</summary>
    Public Shared Sub start_engine()
        If Not main.engine_state Then
            click(main.btnStart)
            If host IsNot Nothing Then host.Dispose()
            host = New HostLink
            host.log = Sub(s) Console.WriteLine(s)
            Assert.IsTrue(host.connect("127.0.0.1", port), "host selected")
        End If
        Assert.IsTrue(host.wait_until(Function() formMain.GEM_comm_state = 1, 20000), "communicating")
    End Sub

    Public Shared Function log_mark() As Integer
        Return ui(Function() main.fLog.txtLog.TextLength)
    End Function

    Public Shared Function log_since(ByVal mark As Integer) As String
        Return ui(Function() main.fLog.txtLog.Text.Substring(Math.Min(mark, main.fLog.txtLog.TextLength)))
    End Function

    Public Shared Function wait_log(ByVal text As String, ByVal mark As Integer, Optional ByVal timeout_ms As Integer = 10000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not log_since(mark).Contains(text)
            If sw.ElapsedMilliseconds > timeout_ms Then Return False
            Thread.Sleep(50)
        End While
        Return True
    End Function

    ''' <summary>Whether the X server stacks a's window over b's, waiting up to 5 s for it to catch up.</summary>
    Public Shared Function stacked_over(ByVal a As Form, ByVal b As Form) As Boolean
        Dim d As IntPtr = XOpenDisplay(IntPtr.Zero)
        Try
            Dim root As IntPtr = XDefaultRootWindow(d)
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do
                Dim order As List(Of IntPtr) = x_children(d, root, Nothing)
                If order.IndexOf(x_top(d, root, ui(Function() a.Handle))) > order.IndexOf(x_top(d, root, ui(Function() b.Handle))) Then Return True
                Thread.Sleep(50)
            Loop While sw.ElapsedMilliseconds < 5000
            Return False
        Finally
            XCloseDisplay(d)
        End Try
    End Function

    ''' <summary>The child of the root window that holds w.</summary>
    Private Shared Function x_top(ByVal d As IntPtr, ByVal root As IntPtr, ByVal w As IntPtr) As IntPtr
        Dim parent As IntPtr
        Do
            x_children(d, w, parent)
            If parent = root Then Return w
            w = parent
        Loop
    End Function

    ''' <summary>w's children from the bottom of the stack to its top.</summary>
    Private Shared Function x_children(ByVal d As IntPtr, ByVal w As IntPtr, ByRef parent As IntPtr) As List(Of IntPtr)
        Dim root, ch As IntPtr, n As Integer
        XQueryTree(d, w, root, parent, ch, n)
        Dim l As New List(Of IntPtr)
        For i As Integer = 0 To n - 1
            l.Add(Runtime.InteropServices.Marshal.ReadIntPtr(ch, i * IntPtr.Size))
        Next
        If ch <> IntPtr.Zero Then XFree(ch)
        Return l
    End Function

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal d As IntPtr) As Integer
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal d As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
    Private Declare Function XFree Lib "libX11.so.6" (ByVal p As IntPtr) As Integer
End Class
