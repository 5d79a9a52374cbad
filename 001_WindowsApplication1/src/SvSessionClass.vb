Imports System.Net.Sockets
Imports System.IO
Imports System.Threading

Partial Class SvSessionClass

    ''' <summary>
    ''' Pairs a group index with its cumulative progress, so Calc_Order can sort the groups and
    ''' still know which group each value belongs to.
    ''' </summary>
    Public Structure OrderData
        Dim grpno As Integer
        Dim stp As Integer
    End Structure

    Private ClSocket As Socket
    Private ClStream As NetworkStream
    Private ClReader As StreamReader
    Public ClWriter As StreamWriter
    Private ClWriteQueue As Queue
    Private ClWriteSignal As AutoResetEvent
    Private ClWriteLoopFlag As Boolean

    ''' <summary>
    ''' clClass and clGrpNo are 1-based and stay 0 until a valid ENTRY arrives. Every handler except
    ''' Process_Entry indexes the shared arrays with clClass-1 and clGrpNo-1, so they depend on
    ''' ENTRY having set these values first.
    ''' </summary>
    Private clClass As Integer
    Private clGroup As String
    Private clGrpNo As Integer

    Private MainForm As Form1
    '--------------------------------------New------------------------------------------------
    Sub New(ByVal SvSocket As Socket, ByVal Mform As Form1)
        MainForm = Mform
        ClSocket = SvSocket
        ClStream = New NetworkStream(ClSocket)
        ClReader = New StreamReader(ClStream, System.Text.Encoding.UTF8)
        ClWriter = New StreamWriter(ClStream, System.Text.Encoding.UTF8)
        ClWriter.AutoFlush = True
        ClWriter.NewLine = vbNewLine
        ClWriteQueue = Queue.Synchronized(New Queue)
        ClWriteSignal = New AutoResetEvent(False)
        ClWriteLoopFlag = True
    End Sub
    '--------------------------------------SvStartThread------------------------------------------------
    Sub SvStartThread()
        Dim RcvThread As New Thread(AddressOf SvReceiveThread)
        RcvThread.IsBackground = True
        RcvThread.Start()

        Dim SendThread As New Thread(AddressOf SvSendThread)
        SendThread.IsBackground = True
        SendThread.Start()

    End Sub

    '-----------------------------------------SvReceiveThread-------------------------------------------------------
    Sub SvReceiveThread()
        Dim RcvData As String
        Try
            Do While True
                RcvData = ClReader.ReadLine()
                If IsNothing(RcvData) Then
                    Process_Shutdown()
                    Exit Do
                Else
                    Process_Command(RcvData)
                End If
            Loop
        Catch ex As Exception
            If clClass > 0 AndAlso ClassStatus(clClass - 1) > 0 Then
                MainForm.Invoke(New MsgDelegate(AddressOf MessageBox.Show), MainForm, ex.Message, "受信スレッドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Process_Shutdown()
        End Try
    End Sub

    Private Sub Process_Command(ByVal RcvData As String)
        Log_SystemData("Rcv" + CStr(clClass) + "-" + clGroup + ">" + RcvData)
        ' The split is limited to 5 fields, so the last field of a MSG keeps any tabs in the chat
        ' text. Invoke is synchronous, so the error box for an unknown command blocks this
        ' receiver until the operator dismisses it.
        Dim cmd() As String = RcvData.Split(Splitter.ToCharArray(), 5)
        Select Case cmd(0)
            Case "ENTRY"
                Process_Entry(cmd)
            Case "STEP"
                Process_Step(cmd)
            Case "MSG"
                Process_MSG(cmd)
            Case Else
                MainForm.Invoke(New MsgDelegate(AddressOf MessageBox.Show), MainForm, RcvData, "受信コマンドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub

    '------------------------------------------------Process_Shutdown-----------------------------------------------
    Private Sub Process_Shutdown()
        ' Only an entered client has a grid row and a session slot to release. Clearing the slot
        ' lets another client enter that class and group again.
        If clClass <> 0 Then
            MainForm.Invoke(New sDGVDelegate(AddressOf MainForm.Set_sDGV), clClass-1, clGrpNo-1, 0, "Down")
            SyncLock SvSessionList.SyncRoot
                SvSessionList(clClass-1, clGrpNo-1) = Nothing
            End SyncLock
        End If
        ClSocket.Close()
        ' Clearing the flag and then signalling wakes SvSendThread, whose loop condition now
        ' fails, so the thread ends; any lines still queued are not sent.
        ClWriteLoopFlag = False
        ClWriteSignal.Set()
    End Sub

    '------------------------------------------------Process_Entry-----------------------------------------------
    Private Sub Process_Entry(ByVal cmd() As String)
        Dim i, cno, gno As Integer
        Dim bAll As Boolean
        ' A command with too few fields, a non-numeric class or an empty group is ignored without
        ' any reply.
        If cmd.Length < 3 OrElse Not Integer.TryParse(cmd(1), cno) OrElse String.IsNullOrEmpty(cmd(2)) Then
            Exit Sub
        End If
        ' The group number comes from the first character of the group field: "A" gives 1 and "E"
        ' gives 5. A group outside that range, a class outside 1..MaxNoClass, or a slot already
        ' taken gets an EERR reply that echoes the two fields.
        gno = Asc(cmd(2)) - Asc("A") + 1
        ' Checking and claiming the slot under one lock prevents two clients from taking the same
        ' class and group.
        SyncLock SvSessionList.SyncRoot
            If cno < 1 OrElse cno > MaxNoClass OrElse gno < 1 OrElse gno > NoGroup OrElse Not SvSessionList(cno-1, gno-1) Is Nothing Then
                SvWriteLine("EERR" & Splitter & cmd(1) & Splitter & cmd(2))
                Exit Sub
            End If
            clClass = cno
            clGroup = cmd(2)
            clGrpNo = gno
            SvSessionList(clClass-1, clGrpNo-1) = Me
            ' bAll stays true only if all NoGroup slots of the class are filled, so only the last
            ' group to enter triggers Inform_Entry.
            bAll = True
            For i = 0 To (NoGroup-1)
                If SvSessionList(clClass-1, i) Is Nothing Then bAll = False
            Next
        End SyncLock
        MainForm.Invoke(New sDGVDelegate(AddressOf MainForm.Set_sDGV), clClass-1, clGrpNo-1, 0, "ENTRY")
        If bAll Then
            Inform_Entry(clClass)
        End If
    End Sub

    ''' <summary>
    ''' Sets ClassStatus to 1 to mark the class as entered and counts it in NoClass, then asks the
    ''' operator to start the experiment.
    ''' </summary>
    Public Sub Inform_Entry(ByVal ClassNo As Integer)
        ClassStatus(ClassNo - 1) = 1
        NoClass += 1
        MainForm.Invoke(New MsgDelegate(AddressOf MessageBox.Show), MainForm, "クラス" + CStr(ClassNo) + "のエントリーが完了しました。実験を開始するには実験開始ボタンをクリックしてください。", "エントリー完了通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    '------------------------------------------------Inform_Step-----------------------------------------------
    Private Sub Inform_Step(ByVal ClassNo As Integer)
        ' Writes this trial's three values for each group into the grid, in columns t*3+1 to
        ' t*3+3; for example, trial 2 fills columns 7, 8 and 9, while column 0 holds the status.
        ' This must run before TrialCounter is incremented.
        Dim g, k As Integer
        Dim t As Integer = TrialCounter(ClassNo-1)
        For g = 0 To (NoGroup-1)
            For k = 0 To 2
                MainForm.Invoke(New iDGVDelegate(AddressOf MainForm.Set_iDGV), ClassNo-1, g, t*3+1+k, StepData(ClassNo-1, g, t, k))
            Next
        Next
        MainForm.Invoke(New MsgDelegate(AddressOf MessageBox.Show), MainForm, "クラス" + CStr(ClassNo) + "のステップデータが揃いました。", "ステップ結果通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    '------------------------------------------------Process_MSG-----------------------------------------------
    Private Sub Process_MSG(ByVal cmd() As String)
        ' The broadcast carries the current trial number, class and group, so every group in the
        ' class sees who sent the text. The text is field 4, so a MSG needs five fields.
        Send_AllGroups(clClass, "MSG" & Splitter & TrialCounter(clClass-1) & Splitter & clClass & Splitter & clGroup & Splitter & cmd(4))
        Save_Log(clClass, cmd)
        MainForm.Invoke(New RTBDelegate(AddressOf MainForm.Set_RTB), clClass, clGroup, cmd(4))
    End Sub
    '------------------------------------------------Process_Step-----------------------------------------------
    Private Sub Process_Step(ByVal cmd() As String)
        Dim iter, tOrder() As Integer
        Dim bReady As Boolean
        ReDim tOrder(0 To (NoGroup-1))
        SyncLock StepData.SyncRoot
            ' Stores this group's step from field 3 for the current trial. Once every group has a
            ' nonzero step, the code computes progress and running totals, shows them, advances
            ' the trial and sends each group its progress.
            StepData(clClass-1, clGrpNo-1, TrialCounter(clClass-1), 0) = Integer.Parse(cmd(3))
            bReady = Check_StepData()
        End SyncLock
        If bReady Then
            Calc_Progress()
            Cum_Progress()
            Inform_Step(clClass)
            ' The counter is advanced before Send_Progress, so the trial just completed is
            ' TrialCounter-1.
            TrialCounter(clClass-1) += 1
            Send_Progress(clClass,TrialCounter(clClass-1)-1)
            ' When the number of completed trials equals a PauseTime entry (3, 6 or 10), every
            ' group receives the ranks and totals. No chat prompt is shown after the last entry.
            For iter = 0 To PauseTime.GetUpperBound(0)
                If PauseTime(iter) = TrialCounter(clClass-1) Then
                    Calc_Order(clClass, TrialCounter(clClass-1)-1, tOrder)
                    Send_ALLDATA(clClass, TrialCounter(clClass-1)-1, tOrder)
                    If (iter <> PauseTime.GetUpperBound(0)) Then
                        MainForm.Invoke(New MsgDelegate(AddressOf MessageBox.Show), MainForm, "クラス" + CStr(clClass) + "の" + CStr(TrialCounter(clClass-1)) + "試行目が終了しました。チャットを開始する場合はチャット開始ボタンを押してください", "チャット開始通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
            Next
        End If
    End Sub

    '----------------------------------------Send_Progress------------------------------------------
    Private Sub Send_Progress(ByVal clno as Integer, ByVal tCount As Integer)
        ' Each group receives only its own progress value (index 1) for trial tCount.
        Dim g As Integer
        Dim OutStr As String
        For g=0 To (NoGroup-1)
            OutStr = "PRGRSS" & Splitter & StepData(clno-1, g, tCount, 1)
            SyncLock SvSessionList.SyncRoot
                If Not SvSessionList(clno-1, g) Is Nothing _
                    Then SvSessionList(clno-1, g).SvWriteLine(OutStr)
            End SyncLock
        Next
    End Sub

    '----------------------------------------Send_ALLDATA----------------------------------------------
    Private Sub Send_ALLDATA(ByVal clno as Integer, ByVal tno As Integer, ByRef ord() As Integer)
        ' Builds "ALLDATA" followed by a rank and a cumulative total for each group in index
        ' order, all tab-separated.
        Dim j As Integer
        Dim OutStr As String = "ALLDATA"

        For j=0 To (NoGroup-1)
            OutStr &= Splitter & ord(j) & Splitter & StepData(clno-1, j, tno, 2)
        Next
        Send_AllGroups(clno, OutStr)
    End Sub

    '----------------------------------------Calc_Order----------------------------------------------
    Private Sub Calc_Order(ByVal clno as Integer, ByVal tno As Integer, ByRef ord() As Integer)
        ' Sorts the groups by cumulative progress in descending order using swaps, then assigns
        ' ranks in which tied groups share a rank. For example, totals 9, 7, 7, 4 and 2 give ranks
        ' 1, 2, 2, 4 and 5. ord is indexed by group number.
        Dim i, j As Integer
        Dim tempOrder As OrderData
        Dim tempData(0 To (NoGroup-1)) As OrderData

        'work data
        For i = 0 To (NoGroup-1)
            With tempData(i)
                .grpno = i
                .stp = StepData(clno-1, i, tno, 2)
            End With
        Next
        'set data
        For i = 0 To (NoGroup-2)
            For j = i To (NoGroup-1)
                If tempData(i).stp < tempData(j).stp Then
                    tempOrder = tempData(i)
                    tempData(i) = tempData(j)
                    tempData(j) = tempOrder
                End If
            Next
        Next
        'write data
        ord(tempData(0).grpno) = 1
        For i = 1 To (NoGroup-1)
            If tempData(i).stp = tempData(i - 1).stp Then
                ord(tempData(i).grpno) = ord(tempData(i-1).grpno)
            Else
                ord(tempData(i).grpno) = i + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Step 1 always earns 1. For step i of 2 or more, the groups that chose it earn i only if
    ''' between 1 and MaxStep+1-i groups chose it; otherwise they earn 0. With MaxStep 5, step 5
    ''' pays only when exactly one group chose it, and step 3 pays when one to three groups did.
    ''' Steps outside 1..MaxStep are never passed to Set_Progress.
    ''' </summary>
    Private Sub Calc_Progress()
        Set_Progress(1, 1)
        For i = 2 To MaxStep
            Dim iCount As Integer = Count_Step(i)
            If (iCount <= (MaxStep + 1 - i)) And (iCount <> 0) Then
                Set_Progress(i, i)
            Else
                Set_Progress(i, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Running total: trial 0 copies its own progress, and later trials add the previous trial's
    ''' total; for example, progress 3 after a total of 5 gives 8. Runs before TrialCounter is
    ''' incremented, so it writes to the current trial.
    ''' </summary>
    Private Sub Cum_Progress()
        Dim i As Integer
        SyncLock StepData.SyncRoot
            For i=0 To (NoGroup-1)
                If TrialCounter(clClass-1) = 0 Then
                    StepData(clClass-1, i, TrialCounter(clClass-1), 2) = StepData(clClass-1, i, TrialCounter(clClass-1), 1)
                Else
                    StepData(clClass-1, i, TrialCounter(clClass-1), 2) = StepData(clClass-1, i, TrialCounter(clClass-1), 1) + StepData(clClass-1, i, TrialCounter(clClass-1)-1, 2)
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sets progress to SetVal for every group in this class whose current-trial step equals stp;
    ''' dimension 1 of StepData is the group index.
    ''' </summary>
    Private Sub Set_Progress(ByVal stp As Integer, ByVal SetVal As Integer)
        Dim i As Integer
        SyncLock StepData.SyncRoot
            For i=0 To StepData.GetUpperBound(1)
                If StepData(clClass-1, i, TrialCounter(clClass-1), 0) = stp Then
                    StepData(clClass-1, i, TrialCounter(clClass-1), 1) = SetVal
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns how many groups of this class chose stp in the current trial.
    ''' </summary>
    Private Function Count_Step(ByVal stp As Integer) As Integer
        Dim i, cnt As Integer
        cnt = 0
        SyncLock StepData.SyncRoot
            For i=0 To StepData.GetUpperBound(1)
                If StepData(clClass-1, i, TrialCounter(clClass-1), 0) = stp Then
                    cnt += 1
                End If
            Next
        End SyncLock
        Return cnt
    End Function

    ''' <summary>
    ''' A step of 0 counts as not yet received, so the trial is complete only when every group's
    ''' step is nonzero.
    ''' </summary>
    Private Function Check_StepData() As Boolean
        Dim i, cnt As Integer
        Check_StepData = False
        cnt = 0
        SyncLock StepData.SyncRoot
            For i=0 To StepData.GetUpperBound(1)
                If StepData(clClass-1, i, TrialCounter(clClass-1), 0) <> 0 Then
                    cnt += 1
                End If
            Next
        End SyncLock
        If cnt >= NoGroup Then
            Check_StepData = True
        End If
    End Function

    '----------------------------------------Save_Log--------------------------------------------
    Private Sub Save_Log(ByVal clsno As Integer, ByRef cmd() As String)
        Dim logmsg As String
        ' The log line holds the current trial number followed by fields 2 to 4 of the command. It
        ' is appended to the chat log of the sender's class, and class numbers outside 1 to 5 are
        ' not logged.
        logmsg = "第" + CStr(TrialCounter(clsno-1)) + "回試行," + cmd(2) + "," + cmd(3) + "," + cmd(4)

        Select Case clsno - 1
            Case 0
                ChatLog1.Add(logmsg)
            Case 1
                ChatLog2.Add(logmsg)
            Case 2
                ChatLog3.Add(logmsg)
            Case 3
                ChatLog4.Add(logmsg)
            Case 4
                ChatLog5.Add(logmsg)
        End Select
    End Sub

    '--------------------------------------SvSendThread------------------------------------------------
    Sub SvSendThread()
        Try
            ' Waits until SvWriteLine or Process_Shutdown sets the signal, then sends queued lines
            ' in order. The AutoResetEvent resets after each wake; lines enqueued during sending
            ' are caught by the inner While or by the next signal.
            Do While ClWriteSignal.WaitOne() AndAlso ClWriteLoopFlag
                While ClWriteQueue.Count > 0
                    ClWriter.WriteLine(ClWriteQueue.Dequeue)
                End While
            Loop
        Catch ex As Exception
            MainForm.Invoke(New MsgDelegate(AddressOf MessageBox.Show), MainForm, ex.Message, "送信スレッドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ClSocket.Close()
        End Try
    End Sub
    '--------------------------------------Send_AllGroups------------------------------------------
    Sub Send_AllGroups(ByVal clno As Integer, ByVal msgString As String)
        ' Queues msgString to every entered group of the class, including this session. The lock
        ' keeps a slot from being cleared between the Nothing check and the write.
        Dim g As Integer
        For g=0 To (NoGroup - 1)
            SyncLock SvSessionList.SyncRoot
                If Not SvSessionList(clno - 1, g) Is Nothing _
                    Then SvSessionList(clno - 1, g).SvWriteLine(msgString)
            End SyncLock
        Next
    End Sub

    '--------------------------------------SvWriteLine------------------------------------------------
    Sub SvWriteLine(ByVal sLine As String)
        ' Only enqueues; the socket write happens on the target session's send thread, so callers
        ' on other sessions' threads do not wait on this client's network. The log entry uses the
        ' target session's class and group.
        ClWriteQueue.Enqueue(sLine)
        ClWriteSignal.Set()
        Log_SystemData("Send" + CStr(clClass) + "-" + clGroup + ">" + sLine)
    End Sub

    '------------------------------------------SysLog------------------------------------------------
    Public Sub Log_SystemData(ByVal s As String)
        Dim t As Date
        t = Date.Now
        SyncLock SysLog.SyncRoot
            ' Prefixes an HH:mm:ss time followed by two spaces, one from the format string and one
            ' from the concatenation.
            SysLog.Add(String.Format("{0:00}:{1:00}:{2:00} ", t.Hour, t.Minute, t.Second) + " " + s)
        End SyncLock
    End Sub

End Class
