''' <summary>
''' Countdown timers driven by one shared 10 ms System.Timers.Timer. Control blocks are linked by
''' index: the active chain starts at top_ptr, the free chain at free_ptr, and nil ends a chain.
''' Each active block holds an event that is set when its count reaches zero.
''' </summary>
Public Class dsh_class_timer
    Private Const nil As Integer = -1
    ''' <summary>
    ''' The timer and the chains are Shared, so constructing another instance resets them for every
    ''' instance.
    ''' </summary>
    Private Shared dsh_timer As System.Timers.Timer         ' shared object

    Private Structure timer_ctb
        Dim [next] As Integer                  ' pointer to a timer control block
        Dim id As Integer                      ' timer id
        Dim t_count As Integer                 ' count down number
        Dim evid As System.Threading.AutoResetEvent
    End Structure

    Private MAX_TIMER As Integer            ' maximum number timer control blocks
    Private Shared top_ptr As Integer       ' pointer to the control block at the head of the ctb chain
    Private Shared free_ptr As Integer      ' pointer to the head of the free ctb chain
    Private Shared ctb() As timer_ctb
    Private Shared syncObject As New Object

    Public Sub New()
        setup_timer(64)
    End Sub

    Public Sub New(ByVal count As Integer)
        setup_timer(count)
    End Sub

    Private Sub setup_timer(ByVal count As Integer)
        Dim i As Integer

        MAX_TIMER = count
        top_ptr = nil
        free_ptr = 0
        ' Every block starts out on the free chain.
        ReDim ctb(MAX_TIMER - 1)

        For i = 0 To MAX_TIMER - 1
            ctb(i).id = i           ' set timer to each ctb
            If i < MAX_TIMER - 1 Then
                ctb(i).next = i + 1
            Else
                ctb(i).next = nil    ' set the last chain = null
            End If
        Next

        ' Create the timer. Set the Interval to 10 milliseconds.
        dsh_timer = New System.Timers.Timer()
        ' One tick is 10 ms, and dsh_start_timer converts milliseconds to ticks.
        dsh_timer.Interval = 10

        ' Hook up the Elapsed event for the timer. 
        AddHandler dsh_timer.Elapsed, AddressOf callback_timer
        dsh_timer.Enabled = True
    End Sub

    ''' <summary>
    ''' Disables ticking, closes the events of timers still active, then disposes the shared timer.
    ''' </summary>
    Public Sub stop_timer()
        Dim i As Integer

        ' stop the dsh timer
        dsh_timer.Enabled = False

        ' delete unreleased timers
        i = top_ptr
        Do While i <> nil
            ctb(i).evid.Close()

            ' move to next ctb
            i = ctb(i).next
        Loop

        dsh_timer.Dispose()
        dsh_timer.Close()
    End Sub

    ''' <summary>
    ''' tv is in milliseconds. Returns the block number, or nil when no block is free.
    ''' </summary>
    Public Function dsh_start_timer(ByVal tv As Integer) As Integer
        Dim timer_n As Integer

        ' "/" divides in floating point and the result is rounded to nearest even on assignment,
        ' for example 250 -> 25, 15 -> 2 and 25 -> 2.
        tv = tv / 10                            ' convert to unit of 10mS timer interval
        System.Threading.Monitor.Enter(syncObject)
        timer_n = get_a_free()                  ' get a free timer
        ' A new block always goes to the head of the active chain.
        If timer_n <> nil Then
            If top_ptr = nil Then               ' if first entry
                top_ptr = timer_n               ' set the timer as top of the chain
                ctb(top_ptr).next = nil
                ctb(timer_n).t_count = tv
            Else
                ' place the new ctb at the head of the ctb chain
                ctb(timer_n).next = top_ptr
                top_ptr = timer_n
                ctb(timer_n).t_count = tv
            End If

            ' A fresh event is made for each start, and do_stop_timer closes it.
            ctb(timer_n).evid = New System.Threading.AutoResetEvent(False)
        End If
        System.Threading.Monitor.Exit(syncObject)

        Return timer_n
    End Function

    ''' <summary>
    ''' x must be a number returned by dsh_start_timer. Once x is stopped, wait_event and
    ''' set_event must not be called for it.
    ''' </summary>
    Public Sub dsh_stop_timer(ByVal x As Integer)
        System.Threading.Monitor.Enter(syncObject)
        do_stop_timer(x)
        System.Threading.Monitor.Exit(syncObject)
    End Sub

    ''' <summary>
    ''' The caller must hold syncObject.
    ''' </summary>
    Private Shared Sub do_stop_timer(ByVal x As Integer)
        Dim ptr2 As Integer = nil           ' pointer to timer[i]
        Dim ptr1 As Integer = nil           ' pointer to timer[i] - 1
        Dim ptr0 As Integer = top_ptr       ' head of the chain

        ' When x is the head, ptr1 stays nil, so only top_ptr is relinked.
        If top_ptr = x Then                 ' if first entry in the chain
            top_ptr = ctb(x).next
            ptr2 = x
        Else                                ' search chain until end of chain or found
            ptr1 = top_ptr
            ptr2 = ctb(ptr0).next
            Do While ptr2 <> nil AndAlso ptr2 <> x
                ptr1 = ptr2
                ptr2 = ctb(ptr2).next
            Loop
        End If

        If ptr2 <> nil Then                 ' x is in the chain, return to free 
            If ptr1 <> nil Then             ' there is a timer before x, remove timer from chain
                ctb(ptr1).next = ctb(x).next
            End If

            ctb(x).evid.Close()
            ctb(x).evid = Nothing

            ' The freed block goes to the head of the free chain and is the next one handed out.
            ctb(x).next = free_ptr
            free_ptr = x
        End If
    End Sub

    Private Function get_a_free() As Integer
        Dim x As Integer                    ' free timer block number

        x = free_ptr
        If x <> nil Then
            free_ptr = ctb(x).next
            ctb(x).next = nil
        End If
        Return x
    End Function

    ''' <summary>
    ''' Blocks until the timer expires or set_event is called, then stops the timer, which returns
    ''' its block to the free chain. The event is auto-reset, so one Set releases one waiter.
    ''' </summary>
    Public Sub wait_event(ByVal tn As Integer)
        ctb(tn).evid.WaitOne()
        dsh_stop_timer(tn)
    End Sub

    Public Sub set_event(ByVal tn As Integer)
        ctb(tn).evid.Set()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. Ticking is disabled while the chain is walked so callbacks do
    ''' not overlap.
    ''' </summary>
    Private Shared Sub callback_timer(ByVal myObject As Object, ByVal myEventArgs As System.EventArgs)
        Dim i As Integer

        dsh_timer.Enabled = False
        System.Threading.Monitor.Enter(syncObject)
        Try
            i = top_ptr
            Do While i <> nil
                ctb(i).t_count -= 1

                ' On expiry the waiter is signalled. A count started below one tick expires at the
                ' first tick. The block stays in the chain until wait_event stops it.
                If ctb(i).t_count <= 0 Then
                    ctb(i).evid.Set()
                End If
                i = ctb(i).next
            Loop
        Finally
            System.Threading.Monitor.Exit(syncObject)
            dsh_timer.Enabled = True
        End Try
    End Sub

End Class
