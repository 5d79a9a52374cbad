' Runs the server window for a multi-class experiment: it resets the shared counters, builds one
' results grid and one message box per class, and starts a background thread that accepts TCP
' clients and hands each one to an SvSessionClass holding a reference to this form. Sessions call
' back into Set_RTB, Set_iDGV and Set_sDGV to show progress, and the buttons broadcast commands
' through Send_AllGroups. Each command moves ClassStatus along 0 (ended), 1 (entry complete), 2
' (experiment running), 3 (chat). On exit btnEnd_Click writes result, chat and system logs as
' Shift_JIS CSV files before closing.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Public Class Form1

    ''' <summary>
    ''' Per-class grids and text boxes are indexed from zero by class number minus one, while the
    ''' four button arrays hold six entries each.
    ''' </summary>
    Private DGV() As DataGridView
    Private RTBX() As RichTextBox
    Private btnExStrt() As Button
    Private btnExEnd() As Button
    Private btnChtStart() As Button
    Private btnChtEnd() As Button

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, j, k, l As Integer
        Dim th1 As System.Threading.Thread

        ' Clears each class's trial count, end flag and status to 0 (ended), so no class accepts
        ' commands until it reaches status 1.
        For i = 0 To TrialCounter.GetUpperBound(0)
            TrialCounter(i) = 0
            ExEndFlag(i) = False
            ClassStatus(i) = 0  '実験終了
        Next i
        NoClass = 0

        For i = 0 To StepData.GetUpperBound(0)
            For j = 0 To StepData.GetUpperBound(1)
                For k = 0 To StepData.GetUpperBound(2)
                    For l = 0 To StepData.GetUpperBound(3)
                        StepData(i, j, k, l) = 0
                    Next l
                Next k
            Next j
        Next i


        ' The control arrays must be filled before the listener starts, because sessions write
        ' through RTBX and DGV as soon as they exist.
        Initialize_Form()

        th1 = New System.Threading.Thread(AddressOf SvSessionThread)
        ' Marked as background so the blocking Accept loop does not keep the process alive after
        ' the form closes.
        th1.IsBackground = True
        th1.Start()

    End Sub

    Public Sub Set_RTB(ByVal ClassNO As Integer, ByVal GroupNo As String, ByVal s As String)
        ' Appends one line tagged with class and group, for example class 2, group "B", text "ok"
        ' gives "2-B>ok"; ClassNO is 1-based here.
        RTBX(ClassNO - 1).AppendText(CStr(ClassNO) + "-" & GroupNo & ">" & s & vbCrLf)
    End Sub
    Public Sub Set_Btn(ByVal btn As Button, ByVal OnOff As Boolean)
        btn.Enabled = OnOff
    End Sub
    ''' <summary>
    ''' m is the zero-based grid index, unlike the 1-based class numbers used elsewhere.
    ''' </summary>
    Public Sub Set_iDGV(ByVal m As Integer, ByVal jColumn As Integer, ByVal iRow As Integer, ByVal i As Integer)

        DGV(m).Item(jColumn, iRow).Value = i

    End Sub
    Public Sub Set_sDGV(ByVal m As Integer, ByVal jColumn As Integer, ByVal iRow As Integer, ByVal s As String)

        DGV(m).Item(jColumn, iRow).Value = s
        ' Only string writes resize the column, since text can be wider than the header.
        DGV(m).AutoResizeColumn(jColumn)

    End Sub

    Private Sub Initialize_Form()
        Dim i, j As Integer

        DGV = {DataGridView1, DataGridView2, DataGridView3, DataGridView4, DataGridView5}
        RTBX = {RichTextBox1, RichTextBox2, RichTextBox3, RichTextBox4, RichTextBox5}
        btnExStrt = {btnExStart0, btnExStart1, btnExStart2, btnExStart3, btnExStart4, btnExStart5}
        btnExEnd = {btnExEnd0, btnExEnd1, btnExEnd2, btnExEnd3, btnExEnd4, btnExEnd5}
        btnChtStart = {btnChtStart0, btnChtStart1, btnChtStart2, btnChtStart3, btnChtStart4, btnChtStart5}
        btnChtEnd = {btnChtEnd0, btnChtEnd1, btnChtEnd2, btnChtEnd3, btnChtEnd4, btnChtEnd5}

        ' Each grid gets NoGroup columns and 1 + 3 * NoTrial rows: row 0 holds status, and trial j
        ' uses rows 3j-2, 3j-1 and 3j. With NoTrial = 2 that is 7 rows, trial 2 taking rows 4 to
        ' 6.
        For i = 0 To MaxNoClass - 1
            TabControl1.TabPages.Item(i).Visible = True

            DGV(i).Enabled = True
            DGV(i).ColumnCount = NoGroup
            DGV(i).AllowUserToAddRows = False
            DGV(i).RowCount = 1 + 3 * NoTrial
            DGV(i).AutoSize = False
            ' Headers A to E are written to columns 0 to 4, so ColumnCount must be at least five
            ' or Columns(j - 65) throws.
            For j = 65 To 69 'Asc("A")
                DGV(i).Columns(j - 65).Frozen = False               '与えられたコンポーネントがすべてのフォーカスなしに適合していないスクロールの間に，凍結されていないようにします
                DGV(i).Columns(j - 65).HeaderText = Chr(j)
                DGV(i).AutoResizeColumn(j - 65)         'タイトルが最大幅を取得する
            Next j

            DGV(i).ScrollBars = ScrollBars.Both
            DGV(i).AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            DGV(i).Rows(0).HeaderCell.Value = "Status"
            For j = 1 To NoTrial
                '凍結されていない，すべてのスクロールが´j * 3を適合する場合，時によってスクロールする可能性のある，を適合するため
                DGV(i).Rows(j * 3 - 2).Frozen = False
                DGV(i).Rows(j * 3 - 1).Frozen = False
                DGV(i).Rows(j * 3).Frozen = False

                DGV(i).Rows(j * 3 - 2).HeaderCell.Value = "第" + CStr(j) + "回入力ステップ"
                DGV(i).Rows(j * 3 - 1).HeaderCell.Value = "          進度"
                DGV(i).Rows(j * 3).HeaderCell.Value = "          累積進度"
            Next j


            DGV(i).AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

        Next i

        ' Inclusive bound because the button arrays hold one more entry than there are grids;
        ' every button of a kind shares one handler and is told apart by its Tag.
        For i = 0 To MaxNoClass
            AddHandler btnExStrt(i).Click, AddressOf btnExStart_Click
            AddHandler btnExEnd(i).Click, AddressOf btnExEnd_Click
            AddHandler btnChtStart(i).Click, AddressOf btnChtStart_Click
            AddHandler btnChtEnd(i).Click, AddressOf btnChtEnd_Click
        Next i
    End Sub

    Public Sub SvSessionThread()

        Try
            Dim otherSocket As Socket
            ' Listens on port 55555 on every IPv4 interface with a backlog of 10; Accept blocks
            ' until a client connects.
            Dim mySocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            Dim ipAdd As IPAddress = IPAddress.Any
            Dim EP As EndPoint = New IPEndPoint(ipAdd, 55555)

            mySocket.Bind(EP)
            mySocket.Listen(10)
            While (True)
                otherSocket = mySocket.Accept()
                ' Each accepted socket gets its own session object, which starts its own thread so
                ' the loop can return to Accept at once.
                Dim ssc As New SvSessionClass(otherSocket, Me)
                ssc.SvStartThread()
            End While
        Catch ex As Exception
            ' Any socket error ends the listener for good; the message box is marshalled to the UI
            ' thread through Invoke.
            Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, ex.Message, _
             "通信用スレッドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' A positive clsno sets that one class; zero or less applies stts to every class whose status
    ''' is above 0, leaving classes at 0 untouched.
    ''' </summary>
    Private Sub Set_ClassStatus(ByVal clsno As Integer, ByVal stts As Integer)
        SyncLock ClassStatus.SyncRoot
            Dim m As Integer
            If clsno > 0 Then
                ClassStatus(clsno - 1) = stts
            Else
                For m = 0 To ClassStatus.GetUpperBound(0)
                    If ClassStatus(m) > 0 Then  '休憩中はスキップ
                        ClassStatus(m) = stts
                    End If
                Next m
            End If
        End SyncLock
    End Sub
    Private Sub btnExStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer

        ' A Tag above zero names one class; otherwise every class at status 1 is started, and
        ' classes not yet at 1 are skipped silently.
        If sender.tag > 0 Then      '特定のクラスの時
            ' Only a class at status 1 (entry complete) may start; it then moves to 2.
            If ClassStatus(sender.tag - 1) = 1 Then
                Send_AllGroups(CInt(sender.tag), "EXSTART")
                Set_ClassStatus(CInt(sender.tag), 2)
            Else
                Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "クラス" & sender.tag & "のエントリーは完了していません。まだ，実験を始められません。", "エントリー未完了通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            For i = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(i) = 1 Then
                    Send_AllGroups(i + 1, "EXSTART")
                    Set_ClassStatus(i + 1, 2)
                End If
            Next i

        End If

    End Sub
    Private Sub btnExEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer

        If sender.tag > 0 Then      '特定のクラスの時
            ' Any class not already at 0 receives EXEND and returns to 0.
            If ClassStatus(sender.tag - 1) > 0 Then
                Send_AllGroups(CInt(sender.tag), "EXEND")
                Set_ClassStatus(CInt(sender.tag), 0)
            End If
        Else
            For i = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(i) > 0 Then
                    Send_AllGroups(i + 1, "EXEND")
                    Set_ClassStatus(i + 1, 0)
                End If
            Next i
        End If


    End Sub
    Private Sub btnChtStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        If sender.tag > 0 Then
            ' Chat may start from status 1 or 2 only, so a class already chatting is not sent
            ' CHTSTART twice.
            If ClassStatus(sender.tag - 1) > 0 AndAlso ClassStatus(sender.tag - 1) < 3 Then
                Send_AllGroups(CInt(sender.tag), "CHTSTART")
                Set_ClassStatus(CInt(sender.tag), 3)
            End If
        Else
            For i = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(i) > 0 AndAlso ClassStatus(i) < 3 Then
                    Send_AllGroups(i + 1, "CHTSTART")
                    Set_ClassStatus(i + 1, 3)
                End If
            Next i

        End If
    End Sub
    Private Sub btnChtEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        If sender.tag > 0 Then  '特定のクラス
            ' Only a class in chat (3) can end it.
            If ClassStatus(sender.tag - 1) = 3 Then
                Send_AllGroups(CInt(sender.tag), "CHTEND")
                Set_ClassStatus(CInt(sender.tag), 2)    'チャット終了後は，常に「実験再開可能ステータス」
            End If
        Else
            For i = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(i) = 3 Then
                    Send_AllGroups(i + 1, "CHTEND")
                    Set_ClassStatus(i + 1, 2)
                End If
            Next i
        End If

    End Sub


    Private Sub Output_Log()
        Dim i As Integer
        Dim fName As String

        ' Only classes that ran at least one trial get a chat log file, named "C" plus the class
        ' number, for example C3- followed by the timestamp.
        For i = 0 To MaxNoClass - 1
            fName = Gen_FileName("C", i + 1)
            If TrialCounter(i) > 0 Then
                ' Picks the chat list for the class; only indexes 0 to 4 map to a list, so a
                ' higher index writes nothing.
                Select Case i
                    Case 0
                        Save_ArrayList(fName, ChatLog1)
                    Case 1
                        Save_ArrayList(fName, ChatLog2)
                    Case 2
                        Save_ArrayList(fName, ChatLog3)
                    Case 3
                        Save_ArrayList(fName, ChatLog4)
                    Case 4
                        Save_ArrayList(fName, ChatLog5)
                End Select
            End If
        Next i
    End Sub
    Private Sub Save_ArrayList(ByVal fname As String, ByVal chatLog As ArrayList)
        ' FileMode.Create overwrites any file of the same name.
        Dim fsw As New FileStream(fname, FileMode.Create)
        Dim j As Integer

        Dim sw As New System.IO.StreamWriter(fsw, System.Text.Encoding.GetEncoding("shift_jis"))
        ' Header begins with a comma so the column titles line up with the log lines below it.
        sw.WriteLine(",クラス,グループ,メッセージ")
        With chatLog
            For j = 0 To .Count - 1
                sw.WriteLine(.Item(j).ToString)
            Next j
        End With

        sw.Close()
    End Sub


    Private Sub Output_Result()
        Dim i As Integer
        Dim fName As String
        For i = 0 To MaxNoClass - 1
            If TrialCounter(i) > 0 Then
                fName = Gen_FileName("S", i + 1)
                Save_DataGridView(i + 1, fName)
            End If
        Next i

    End Sub
    Private Sub Save_DataGridView(ByVal clno As Integer, ByVal fName As String)
        Dim fsw As New FileStream(fName, FileMode.Create)
        Dim i, j, k As Integer
        Dim sw As System.IO.StreamWriter
        Dim lstr As String
        Dim itemNames() As String = {"入力ステップ,", "進度,", "累積進度,"}
        Dim grid As DataGridView

        sw = New System.IO.StreamWriter(fsw, System.Text.Encoding.GetEncoding("shift_jis"))

        Try
            sw.WriteLine(",グループA,グループB,グループC,グループD,グループE")
            grid = DGV(clno - 1)

            ' Steps through the grid three rows at a time, starting after the status row, so i is
            ' the first row of each trial.
            For i = 1 To grid.Rows.Count - 1 Step 3
                For k = 0 To 2
                    If k = 0 Then
                        ' Trial number from the block's first row: i = 1 gives 1, i = 4 gives 2.
                        lstr = "第" + CStr(i \ 3 + 1) + "回"
                    Else
                        lstr = "      "
                    End If
                    lstr = lstr & itemNames(k)
                    For j = 0 To grid.Columns.Count - 1
                        ' Empty cells are written as 0 so every CSV row keeps one value per group
                        ' column.
                        If grid.Rows(i + k).Cells(j).Value <> Nothing Then
                            lstr = lstr + grid.Rows(i + k).Cells(j).Value.ToString
                        Else
                            lstr = lstr + "0"
                        End If
                        If j < grid.Columns.Count - 1 Then
                            lstr = lstr + ","
                        End If

                    Next j

                    sw.WriteLine(lstr)
                Next k
            Next i

        Catch ex As Exception
            Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, ex.Message, "結果ファイル出力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Closed after the Try block, so the file is released whether or not writing failed.
        sw.Close()


    End Sub

    Private Function Gen_FileName(ByVal t As String, ByVal clno As Integer) As String
        Dim fName As String
        Dim Dt As Date = Date.Now()

        ' Builds prefix, class number, a dash, then the local time as yyyyMMddHHmmss and ".csv";
        ' second resolution means two calls with the same prefix and class in one second give the
        ' same name.
        fName = t + CStr(clno) + "-" + _
            String.Format("{0:0000}{1:00}{2:00}{3:00}{4:00}{5:00}", _
            Dt.Year, Dt.Month, Dt.Day, Dt.Hour, Dt.Minute, Dt.Second) + ".csv"

        Return fName
    End Function
    Private Sub Output_Syslog()
        ' 99 is only a filler for the class number in the name, giving SysLog99- plus the
        ' timestamp.
        Dim fName As String = Gen_FileName("SysLog", 99)
        Dim fsw As New FileStream(fName, FileMode.Create)
        Dim j As Integer

        Dim sw As New System.IO.StreamWriter(fsw, System.Text.Encoding.GetEncoding("shift_jis"))

        With SysLog
            For j = 0 To .Count - 1
                sw.WriteLine(.Item(j).ToString)
            Next j
        End With

        sw.Close()
    End Sub
    Public Sub Send_AllGroups(ByVal clno As Integer, ByVal msgString As String)
        Dim i As Integer

        ' Locks the session table so sessions cannot be added or removed while a command is sent;
        ' empty group slots are skipped.
        SyncLock SvSessionList.SyncRoot
            For i = 0 To NoGroup - 1
                If SvSessionList(clno - 1, i) IsNot Nothing Then
                    SvSessionList(clno - 1, i).SvWriteLine(msgString)
                End If
            Next i
        End SyncLock
    End Sub


    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        '終了処理
        Output_Result()
        Output_Log()
        Output_Syslog()
        Me.Close()
    End Sub


End Class
