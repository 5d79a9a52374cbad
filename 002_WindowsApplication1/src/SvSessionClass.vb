Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text


''' <summary>
''' One instance serves one client socket. A receive thread parses colon-separated command lines,
''' and a send thread writes queued lines, so other sessions can send to this client without
''' blocking on the network.
''' </summary>
Class SvSessionClass
    'サーバー側セッションクラス
    '自インスタンス内のデータ管理は0から始める
    Dim ClSocket As Socket
    Dim ClStream As NetworkStream
    Dim ClReader As StreamReader
    Public ClWriter As StreamWriter
    Dim ClWriteQueue As Queue
    Dim ClWriteSignal As AutoResetEvent
    Dim ClWriteLoopFlag As Boolean

    ''' <summary>
    ''' clClass and clGrpNo are 1-based and stay 0 until a successful ENTRY; clGroup keeps the group
    ''' letter as the client sent it.
    ''' </summary>
    Dim clClass As Integer
    Dim clGroup As String
    Dim clGrpNo As Integer

    ''' <summary>
    ''' Pairs a 0-based group index with its cumulative progress so Calc_Order can sort groups and
    ''' still know which rank belongs to whom.
    ''' </summary>
    Structure OrderData
        Dim grpno As Integer
        Dim stp As Integer
    End Structure


    ''' <summary>
    ''' Every event is raised on this session's receive thread, with class and group numbers
    ''' 1-based.
    ''' </summary>
    Public Event SvEntry(ByVal cno As Integer)
    Public Event SvStep(ByVal cno As Integer)
    Public Event SvChat(ByVal cno As Integer, ByVal tno As Integer)
    Public Event SvMsg(ByVal cno As Integer, ByVal gno As String, ByVal trialno As Integer, ByVal msg As String)
    Public Event SvChgStatus(ByVal cno As Integer, ByVal gno As Integer, ByVal Status As String)

    ''' <summary>
    ''' The writer uses UTF-8 with CRLF line endings and AutoFlush, so each dequeued line reaches
    ''' the client at once. The queue is synchronized because other sessions enqueue into it through
    ''' SvWriteLine.
    ''' </summary>
    Public Sub New(ByVal SvSocket As Socket)
        '初期化
        ClSocket = SvSocket
        ClStream = New NetworkStream(ClSocket)
        ClReader = New StreamReader(ClStream, Encoding.UTF8)
        ClWriter = New StreamWriter(ClStream, Encoding.UTF8)
        ClWriter.AutoFlush = True
        ClWriter.NewLine = vbCrLf
        ClWriteQueue = Queue.Synchronized(New Queue)
        ClWriteSignal = New AutoResetEvent(False)
        ClWriteLoopFlag = True

    End Sub

    ''' <summary>
    ''' Both threads are background threads, so open sessions do not keep the process alive.
    ''' </summary>
    Public Sub SvStartThread()
        'スレッド作成・起動
        Dim SvReceiveThread As New Thread( _
         AddressOf Me.SvReceiveThread)
        SvReceiveThread.IsBackground = True
        SvReceiveThread.Start()

        Dim SvSendThread As New Thread(AddressOf Me.SvSendThread)
        SvSendThread.IsBackground = True
        SvSendThread.Start()
    End Sub

    Public Sub SvReceiveThread()
        '受信スレッド
        Try
            Dim rcvString As String

            While True
                ' ReadLine returns Nothing when the client closes its side, which ends the loop
                ' through a normal shutdown.
                rcvString = ClReader.ReadLine()
                If IsNothing(rcvString) Then
                    Process_Shutdown()
                    Exit While
                Else
                    'コマンド処理
                    Process_Command(rcvString)
                End If
            End While
        Catch ex As Exception
            ' The error box appears only for a session that has entered a class whose status is
            ' past 0. Either way the session is shut down.
            If clClass > 0 Then
                If ClassStatus(clClass - 1) > 0 Then
                    MessageBox.Show(ex.Message, "受信スレッドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
            Process_Shutdown()
        End Try
    End Sub
    Private Sub Process_Command(ByVal RcvData As String)
        'コマンド処理
        Dim rcv() As String = RcvData.Split(Splitter.ToCharArray(), 5)
        Select Case rcv(0)
            Case "ENTRY"
                Process_Entry(rcv)
            Case "STEP"
                Process_Step(rcv)
            Case "MSG"
                Process_MSG(rcv)
            Case Else
                MessageBox.Show(rcv(0), "受信コマンドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub

    Private Sub Process_Shutdown()
        'サーバースレッド終了
        If Not clClass = 0 Then
            RaiseEvent SvChgStatus(clClass, clGrpNo, "Down")
            SvSessionList(clClass - 1, clGrpNo - 1) = Nothing
        End If
        ClSocket.Close()
        ' The flag is cleared before the signal is set, so the send thread wakes, sees False and
        ' exits.
        ClWriteLoopFlag = False
        ClWriteSignal.Set()
    End Sub

    ''' <summary>
    ''' Expects "ENTRY:class:groupletter". Only the first character of the letter counts, so "A"
    ''' gives group 1 and "E" gives group 5.
    ''' </summary>
    Private Sub Process_Entry(ByRef cmd() As String)
        'Entry処理
        Dim okflag As Boolean
        Dim freeflag As Boolean
        Dim i As Integer
        Dim cno As Integer
        Dim gno As Integer
        If cmd.Length < 3 OrElse Not Integer.TryParse(cmd(1), cno) OrElse String.IsNullOrEmpty(cmd(2)) Then
            Exit Sub
        End If
        gno = Asc(cmd(2)) - Asc("A") + 1
        If cno < 1 OrElse cno > MaxNoClass OrElse gno < 1 OrElse gno > NoGroup Then
            SvWriteLine("EERR" & Splitter & cmd(1) & Splitter & cmd(2))
            Exit Sub
        End If
        ' The free check and the claim happen under one lock, so two clients racing for the same
        ' class and group cannot both win. The loser gets EERR.
        SyncLock SvSessionList.SyncRoot
            freeflag = SvSessionList(cno - 1, gno - 1) Is Nothing
            If freeflag Then SvSessionList(cno - 1, gno - 1) = Me
        End SyncLock
        If freeflag Then
            clClass = cno
            clGroup = cmd(2)
            clGrpNo = gno
            RaiseEvent SvChgStatus(clClass, clGrpNo, "ENTRY")
            SyncLock SvSessionList.SyncRoot
                SvSessionList(clClass - 1, clGrpNo - 1) = Me
                okflag = True
                ' SvEntry is raised only when every group slot of this class is filled. With five
                ' groups, it fires on the fifth successful entry.
                For i = 0 To SvSessionList.GetUpperBound(1)
                    If SvSessionList(clClass - 1, i) Is Nothing Then
                        okflag = False
                        Exit For
                    End If
                Next
            End SyncLock
            If okflag Then '全groupのentryが完了
                RaiseEvent SvEntry(clClass)
            End If
        Else
            SvWriteLine("EERR" & Splitter & cmd(1) & Splitter & cmd(2))
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Expects the step in cmd(3), from 1 to MaxStep. The line is ignored unless this session has
    ''' entered and the class still has a trial left.
    ''' </summary>
    Private Sub Process_Step(ByVal cmd() As String)
        'STEP処理
        Dim i As Integer   '一般的なカウンタ
        Dim odr(NoGroup - 1) As Integer  '一斉指示配列
        Dim stp As Integer
        Dim okflag As Boolean  '全データ取り込み済み

        If clClass < 1 OrElse clClass > MaxNoClass OrElse clGrpNo < 1 OrElse clGrpNo > NoGroup Then
            Exit Sub
        End If
        If cmd.Length < 4 OrElse Not Integer.TryParse(cmd(3), stp) OrElse stp < 1 OrElse stp > MaxStep Then
            Exit Sub
        End If
        If TrialCounter(clClass - 1) < 0 OrElse TrialCounter(clClass - 1) > NoTrial - 1 Then
            Exit Sub
        End If

        '全データの取り込みをチェック
        SyncLock StepData.SyncRoot
            ' Field 0 starts at 0 (not yet submitted). A group that sends again before the trial
            ' completes overwrites its own earlier step.
            StepData(clClass - 1, clGrpNo - 1, TrialCounter(clClass - 1), 0) = stp
            okflag = Check_StepData()
        End SyncLock
        ' Only the group whose STEP completes the set does the scoring, the broadcasts and the
        ' counter increment for the whole class.
        If okflag Then
            Calc_Progress()
            Cum_Progress()
            RaiseEvent SvStep(clClass)
            Send_Progress(clClass)

            ' Trial numbers here are 1-based: with PauseTime {3, 6, 10}, ALLDATA is sent after the
            ' third, sixth and tenth trials. SvChat is raised after the first two only.
            For i = 0 To PauseTime.GetUpperBound(0)
                If PauseTime(i) = TrialCounter(clClass - 1) + 1 Then
                    Calc_Order(clClass, TrialCounter(clClass - 1), odr)
                    Send_ALLDATA(clClass, TrialCounter(clClass - 1), odr)
                    If Not i = PauseTime.GetUpperBound(0) Then
                        RaiseEvent SvChat(clClass, TrialCounter(clClass - 1) + 1)
                    End If
                    Exit For
                End If
            Next

            SyncLock TrialCounter.SyncRoot
                ' The increment happens after scoring and sending, so every helper above still
                ' reads the completed trial.
                TrialCounter(clClass - 1) += 1
            End SyncLock

        End If

    End Sub

    ''' <summary>
    ''' Each group receives only its own progress value (field 1) for the trial just completed.
    ''' </summary>
    Private Sub Send_Progress(ByVal clno As Integer)
        'グループの進行状況送信
        Dim groupcounter As Integer = 0
        Dim msgstring As String
        For groupcounter = 0 To NoGroup - 1
            msgstring = "PRGRSS" & Splitter & StepData(clno - 1, groupcounter, TrialCounter(clno - 1), 1)
            SyncLock SvSessionList.SyncRoot
                If Not SvSessionList(clno - 1, groupcounter) Is Nothing Then SvSessionList(clno - 1, groupcounter).SvWriteLine(msgstring)
            End SyncLock
        Next
    End Sub

    ''' <summary>
    ''' The message lists, in group order, each group's rank and cumulative progress:
    ''' "ALLDATA:rank1:cum1:…:rank5:cum5".
    ''' </summary>
    Private Sub Send_ALLDATA(ByVal clno As Integer, ByVal tno As Integer, ByRef ord() As Integer)
        'データセット送信
        Dim msgstring As String = "ALLDATA"
        Dim grpcounter As Integer = 0
        For grpcounter = 0 To NoGroup - 1
            msgstring &= Splitter & ord(grpcounter) & Splitter & StepData(clno - 1, grpcounter, tno, 2)
        Next

        Send_AllGroups(clno, msgstring)
    End Sub

    ''' <summary>
    ''' Sorts groups by cumulative progress, highest first, and writes each group's rank into ord by
    ''' group index. Tied groups share a rank and the next rank skips. Example: cumulative values
    ''' A=7, B=9, C=7, D=3, E=9 give B=1, E=1, A=3, C=3, D=5.
    ''' </summary>
    Private Sub Calc_Order(ByVal clno As Integer, ByVal tno As Integer, ByRef ord() As Integer)
        Dim gcnt As Integer = 0
        Dim gcnt2 As Integer = 0
        Dim tmporder As OrderData
        Dim odr(NoGroup - 1) As OrderData

        '初期値設定
        For gcnt = 0 To NoGroup - 1
            odr(gcnt).grpno = gcnt
            odr(gcnt).stp = StepData(clno - 1, gcnt, TrialCounter(clno - 1), 2)
        Next

        '並べ替えループ
        For gcnt = 0 To NoGroup - 2
            For gcnt2 = gcnt To NoGroup - 1
                If odr(gcnt).stp < odr(gcnt2).stp Then
                    tmporder = odr(gcnt)
                    odr(gcnt) = odr(gcnt2)
                    odr(gcnt2) = tmporder
                End If
            Next
        Next

        '並び順確定
        ord(odr(0).grpno) = 1
        For gcnt = 1 To NoGroup - 1
            If odr(gcnt).stp = odr(gcnt - 1).stp Then
                ord(odr(gcnt).grpno) = ord(odr(gcnt - 1).grpno)
            Else
                ord(odr(gcnt).grpno) = gcnt + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Step 1 always scores 1. A step sc from 2 up scores sc only if between 1 and MaxStep-sc+1
    ''' groups chose it; otherwise it scores 0. With MaxStep 5, two groups on step 5 both get 0,
    ''' while up to three groups on step 3 each get 3.
    ''' </summary>
    Private Sub Calc_Progress()
        'ステップ進行状況判定
        Dim sc As Integer  'ステップカウンタ
        Dim cdt As Integer  '継続性判定用変数

        Set_Progress(1, 1)  'ステップ１設定
        For sc = 2 To MaxStep
            cdt = Count_Step(sc)
            If cdt <= MaxStep - sc + 1 And Not cdt = 0 Then
                Set_Progress(sc, sc)
            Else
                Set_Progress(sc, 0)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Cumulative progress is this trial's progress plus the previous trial's cumulative value. For
    ''' example, progress 3, 0, 5 over three trials gives 3, 3, 8.
    ''' </summary>
    Private Sub Cum_Progress()
        '累積進行数計算サブルーチン
        Dim sc As Integer

        For sc = 0 To NoGroup - 1
            If TrialCounter(clClass - 1) = 0 Then
                StepData(clClass - 1, sc, TrialCounter(clClass - 1), 2) = StepData(clClass - 1, sc, TrialCounter(clClass - 1), 1)
            Else
                StepData(clClass - 1, sc, TrialCounter(clClass - 1), 2) = StepData(clClass - 1, sc, TrialCounter(clClass - 1), 1) + StepData(clClass - 1, sc, TrialCounter(clClass - 1) - 1, 2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes SetVal into field 1 for every group whose chosen step equals stp in the current
    ''' trial.
    ''' </summary>
    Private Sub Set_Progress(ByVal stp As Integer, ByVal SetVal As Integer)
        'ステップ進行数をセット
        Dim cntr As Integer

        For cntr = 0 To StepData.GetUpperBound(1)
            If StepData(clClass - 1, cntr, TrialCounter(clClass - 1), 0) = stp Then
                StepData(clClass - 1, cntr, TrialCounter(clClass - 1), 1) = SetVal
            End If
        Next
    End Sub

    Private Function Count_Step(ByVal stp As Integer) As Integer
        'ステップ数カウント
        Dim sc As Integer
        Dim countstp As Integer = 0

        For sc = 0 To StepData.GetUpperBound(1)
            If StepData(clClass - 1, sc, TrialCounter(clClass - 1), 0) = stp Then countstp += 1
        Next

        Return countstp
    End Function

    ''' <summary>
    ''' True only when all NoGroup groups have a nonzero step for the current trial. Process_Step
    ''' already holds this lock, and re-entering it on the same thread is allowed.
    ''' </summary>
    Private Function Check_StepData() As Boolean
        '全てのデータの取り込みをチェック
        Dim cntr As Integer
        Dim chkstpdata As Integer = 0

        SyncLock StepData.SyncRoot
            For cntr = 0 To StepData.GetUpperBound(1)
                If Not StepData(clClass - 1, cntr, TrialCounter(clClass - 1), 0) = 0 Then
                    chkstpdata += 1
                End If
            Next
        End SyncLock

        Check_StepData = chkstpdata >= NoGroup

    End Function

    Private Sub Process_MSG(ByVal cmd() As String)
        'メッセージ処理処理
        Send_AllGroups(clClass, "MSG" & Splitter & TrialCounter(clClass - 1) & Splitter & clClass & Splitter & clGroup & Splitter & cmd(4))

        Save_Log(clClass, cmd)

        RaiseEvent SvMsg(clClass, clGroup, TrialCounter(clClass - 1), cmd(4))

    End Sub

    Private Sub Save_Log(ByVal clsno As Integer, ByRef cmd() As String)
        '制裁仕様ログをセットする
        Dim tmplog As String
        ' The entry records the 0-based trial counter together with fields 2 to 4 of the command,
        ' joined by commas. A class number outside 1 to 5 is not logged.
        tmplog = "第" & TrialCounter(clsno - 1) & "回試行," & cmd(2) & "," & cmd(3) & "," & cmd(4)

        Select Case clsno - 1
            Case 0
                ChatLog1.Add(tmplog)
            Case 1
                ChatLog2.Add(tmplog)
            Case 2
                ChatLog3.Add(tmplog)
            Case 3
                ChatLog4.Add(tmplog)
            Case 4
                ChatLog5.Add(tmplog)
        End Select

    End Sub
    Public Sub SvSendThread()
        '送信スレッド
        Try
            ' WaitOne blocks first and the flag is checked only after waking, so a shutdown signal
            ' ends the loop. Several Set calls before a wake collapse into one, which is why the
            ' inner loop empties the whole queue.
            While ClWriteSignal.WaitOne AndAlso ClWriteLoopFlag
                While ClWriteQueue.Count > 0
                    ClWriter.WriteLine(ClWriteQueue.Dequeue)
                End While
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message, "送信スレッドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ClSocket.Close()
        End Try

    End Sub

    Public Sub Send_AllGroups(ByVal clno As Integer, ByVal msgString As String)
        '全groupにデータ送信
        Dim groupcounter As Integer = 0
        For groupcounter = 0 To NoGroup - 1
            ' Holding the list lock keeps a slot from being cleared by a shutdown between the
            ' Nothing check and the enqueue.
            SyncLock SvSessionList.SyncRoot
                If Not SvSessionList(clno - 1, groupcounter) Is Nothing Then SvSessionList(clno - 1, groupcounter).SvWriteLine(msgString)
            End SyncLock
        Next

    End Sub

    Public Sub SvWriteLine(ByVal sLine As String)
        'キューに書き込み
        ClWriteQueue.Enqueue(sLine)
        '通知
        ClWriteSignal.Set()
    End Sub

End Class
