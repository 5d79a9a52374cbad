' Runs the experimenter's control window: a background thread accepts TCP clients, wraps each
' connection in an SvSessionClass, and relays its events onto the UI thread, where they fill
' per-class grids and chat boxes and update the shared ClassStatus array. The operator's buttons
' read ClassStatus to decide which classes may move on, send a command word to every group of
' those classes through Send_AllGroups, and then set the new status. The status codes 0 (none or
' ended), 1 (entered), 2 (experiment running) and 3 (chatting) therefore form a small state
' machine. Class and group numbers arrive 1-based and become 0-based indexes at each access. On
' exit, the grid and chat log of every class whose TrialCounter is above zero are written as
' Shift_JIS CSV files named by type, class and time.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Filled by Initialize_Form so that a 0-based class index picks that class's grid or chat box;
    ''' each of these two arrays has five entries, one per class tab.
    ''' </summary>
    Dim DGV() As DataGridView
    Dim RTBX() As RichTextBox
    ''' <summary>
    ''' The four button arrays have six entries each; the click handlers read a button's Tag,
    ''' treating 0 as every class and n as class n.
    ''' </summary>
    Dim btnExStrt() As Button
    Dim btnExEnd() As Button
    Dim btnChtStart() As Button
    Dim btnChtEnd() As Button

    'Form Load roution ************************************************************************************
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim classno As Integer
        Dim trialno As Integer
        Dim groupno As Integer
        Dim stepno As Integer

        ' The Inform_* handlers run on the UI thread through Invoke (see SvSessionThread).
        CheckForIllegalCrossThreadCalls = False         'スレッドセーフでない例外禁止の解除

        ' Every class slot starts with no trials, no end flag and status 0, so no button handler
        ' acts on a class until an entry event sets its status to 1.
        For classno = 0 To TrialCounter.GetUpperBound(0) 'TrialCouterの初期化
            TrialCounter(classno) = 0
            ExEndFlag(classno) = False
            ClassStatus(classno) = 0
        Next
        ' NoClass counts entry events and is raised in Inform_Entry.
        NoClass = 0
        ' Clears every cell of StepData; Inform_Step later reads it as (class, group, trial
        ' counter, item 0 to 2).
        For trialno = 0 To StepData.GetUpperBound(0)    'StepDataの初期化
            For classno = 0 To StepData.GetUpperBound(1)
                For groupno = 0 To StepData.GetUpperBound(2)
                    For stepno = 0 To StepData.GetUpperBound(3)
                        StepData(trialno, classno, groupno, stepno) = 0
                    Next
                Next
            Next
        Next

        ' The grids and control arrays must exist before the listener starts, because the first
        ' relayed event indexes DGV and RTBX.
        Initialize_Form()

        Dim ServerSessionThread As New Threading.Thread(AddressOf SvSessionThread) 'サーバー通信用スレッドBの定義
        ' A background thread does not keep the process alive, so closing the form ends the
        ' program even while Accept is still blocking.
        ServerSessionThread.IsBackground = True                 'サーバー通信用スレッドBがバックグラウンドスレッドであると設定
        ServerSessionThread.Start()                             'サーバー通信用スレッドBの実行開始
    End Sub
    Private Sub Initialize_Form()                   'Form_Load内で呼ばれるルーチンでタブコントロールの初期化を行う
        Dim classno As Integer
        Dim collno As Integer
        Dim stp As Integer
        DGV = New DataGridView() {DataGridView1, DataGridView2, DataGridView3, DataGridView4, DataGridView5}  'DataGridViewオブジェクトの配列
        RTBX = New RichTextBox() {RichTextBox1, RichTextBox2, RichTextBox3, RichTextBox4, RichTextBox5}        'RichTextBoxオブジェクトの配列
        btnExStrt = New Button() {btnExStart0, btnExStart1, btnExStart2, btnExStart3, btnExStart4, btnExStart5} 'btnExStartオブジェクトの配列
        btnExEnd = New Button() {btnExEnd0, btnExEnd1, btnExEnd2, btnExEnd3, btnExEnd4, btnExEnd5}              'btnExEndオブジェクトの配列
        btnChtStart = New Button() {btnChtStart0, btnChtStart1, btnChtStart2, btnChtStart3, btnChtStart4, btnChtStart5}    'btnChtStartオブジェクトの配列
        btnChtEnd = New Button() {btnChtEnd0, btnChtEnd1, btnChtEnd2, btnChtEnd3, btnChtEnd4, btnChtEnd5}        'btnChtEndオブジェクトの配列

        For classno = 0 To MaxNoClass - 1 'クラスごとのタブコントロールの初期化
            TabControl1.TabPages(classno).Visible = True        'タブページの表示
            DGV(classno).Enabled = True                         'DataGridViewオブジェクトの有効化
            ' One column per group and one row block per trial give each class grid its fixed
            ' layout.
            DGV(classno).ColumnCount = NoGroup                  'DataGridViewの列数に5を設定
            DGV(classno).AllowUserToAddRows = False             '行の追加を禁止(31行すべてを実際の行に)
            ' Row 0 holds each group's status and every trial takes three rows after it; for
            ' example, NoTrial = 10 gives 1 + 30 = 31 rows.
            DGV(classno).RowCount = 1 + 3 * NoTrial             'DataGridViewの行数に31を設定
            DGV(classno).AutoSize = False                       'AutoSizeをFalseに
            ' Loops over the character codes of A to E, so columns 0 to 4 are touched and
            ' ColumnCount (NoGroup) must be at least 5.
            For collno = Asc("A") To Asc("E")                   '列名 → A,B,C,D,E
                DGV(classno).Columns(collno - Asc("A")).Frozen = False  'DataGridViewの列の凍結を解除
                DGV(classno).Columns(collno - Asc("A")).HeaderText = Chr(collno)    '列のヘッダー名をプレーンテキストで表示
                DGV(classno).AutoResizeColumn(collno - Asc("A"))    'DataGridViewの列の幅を自動測定
            Next
            DGV(classno).ScrollBars = ScrollBars.Both           '両方向にスクロールバーの表示
            DGV(classno).AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells 'DataGridView全体の列の幅を自動測定
            DGV(classno).Rows(0).HeaderCell.Value = "Status"    '行名 → Status,第Ｎ回入力ステップ
            ' Trial stp owns rows 3*stp-2, 3*stp-1 and 3*stp: trial 1 gets rows 1 to 3, and trial
            ' 2 gets rows 4 to 6.
            For stp = 1 To NoTrial                              '第Ｎ回入力ステップ,進度,累積進度
                DGV(classno).Rows(stp * 3 - 2).Frozen = False   'DataGridViewの行の凍結を解除
                DGV(classno).Rows(stp * 3 - 1).Frozen = False   'DataGridViewの行の凍結を解除
                DGV(classno).Rows(stp * 3).Frozen = False       'DataGridViewの行の凍結を解除
                DGV(classno).Rows(stp * 3 - 2).HeaderCell.Value = "第" & stp & "回入力ステップ"    '行のヘッダ名をセット
                DGV(classno).Rows(stp * 3 - 1).HeaderCell.Value = "          進度"
                DGV(classno).Rows(stp * 3).HeaderCell.Value = "          累積進度"
            Next
            DGV(classno).AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)      'DataGridView行のヘッダーの幅を自動測定
        Next
        ' Runs to MaxNoClass inclusive, one further than the grid loop, because index 0 of each
        ' button array comes before the per-class buttons; a MaxNoClass above 5 would run past the
        ' six-entry arrays.
        For classno = 0 To MaxNoClass
            AddHandler btnExStrt(classno).Click, AddressOf Me.btnExStart_Click              '実験開始ボタンのアドレスハンドラをバインド
            AddHandler btnExEnd(classno).Click, AddressOf Me.btnExEnd_Click                '実験終了ボタンのアドレスハンドラをバインド
            AddHandler btnChtStart(classno).Click, AddressOf Me.btnChtStart_Click          'チャット開始ボタンのアドレスハンドラをバインド
            AddHandler btnChtEnd(classno).Click, AddressOf Me.btnChtEnd_Click              'チャット終了ボタンのアドレスハンドラをバインド
        Next
    End Sub
    ''' <summary>
    ''' Accepts clients forever; each accepted socket gets its own SvSessionClass, and its events
    ''' are wired before SvStartThread is called, so handlers are in place once the session runs.
    ''' </summary>
    Public Sub SvSessionThread()                        'サーバー通信用スレッドB
        Try
            Dim svsoc As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp) 'ソケットを作成
            Dim LocalAddress As IPAddress = IPAddress.Any
            ' Bound to every local IPv4 address on port 55555, the port clients must use;
            ' Listen(10) lets pending connections queue while the loop is busy wiring a session.
            Dim LocalEnd As New IPEndPoint(LocalAddress, 55555)     'ローカルエンドポイントを作成
            svsoc.Bind(LocalEnd)                                    'ソケットをバインド
            svsoc.Listen(10)                                        'リッスン

            While True
                Dim svsock As Socket = svsoc.Accept()               'デフォルトのリスニングソケットでクライアントからの接続を受け入れ、新しいソケットを返す
                Dim SvSs As New SvSessionClass(svsock)              'SvSessionクラスのオブジェクトを生成
                ' Each lambda captures its arguments and runs the matching Inform_* handler
                ' through Invoke, which waits for the UI thread; three of the five handlers show a
                ' modal MessageBox, so the thread that raised the event stays blocked until the
                ' operator dismisses it.
                AddHandler SvSs.SvEntry, Sub(c As Integer) Invoke(New MethodInvoker(Sub() Inform_Entry(c)))     'Entryイベントのアドレスハンドラのバインド
                AddHandler SvSs.SvStep, Sub(c As Integer) Invoke(New MethodInvoker(Sub() Inform_Step(c)))       'Stepイベントのアドレスハンドラのバインド
                AddHandler SvSs.SvChat, Sub(c As Integer, t As Integer) Invoke(New MethodInvoker(Sub() Inform_Chat(c, t)))       'Chatイベントのアドレスハンドラのバインド
                AddHandler SvSs.SvMsg, Sub(c As Integer, g As String, t As Integer, m As String) Invoke(New MethodInvoker(Sub() Inform_Msg(c, g, t, m)))         'Msgイベントのアドレスハンドラのバインド
                AddHandler SvSs.SvChgStatus, Sub(c As Integer, g As Integer, st As String) Invoke(New MethodInvoker(Sub() Inform_Status(c, g, st)))    'ChgStatusイベントのアドレスハンドラのバインド
                SvSs.SvStartThread()                                'サーバーセッションを開始
            End While
        Catch ex As Exception
            ' Any exception, such as the port already being in use at Bind, ends the accept loop,
            ' so no further clients can connect after this message.
            System.Windows.Forms.MessageBox.Show(ex.Message, "通信用スレッドエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' ClassNo is 1-based; status 1 marks the class as entered, which btnExStart_Click requires
    ''' before it sends EXSTART.
    ''' </summary>
    Public Sub Inform_Entry(ByVal ClassNo As Integer)      'Entryイベントが発生したときの処理
        ClassStatus(ClassNo - 1) = 1                             'ClassStatusの設定
        ' NoClass goes up once per entry event.
        NoClass += 1                                        'エントリーしたクラスの数
        MessageBox.Show("クラス" & ClassNo & "のエントリーが完了しました。実験を開始するには実験開始ボタンをクリックしてください。", "エントリー完了通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Copies the three StepData items of every group for the class's current TrialCounter into
    ''' that trial's three rows; for TrialCounter = 2 the values go to rows 7, 8 and 9.
    ''' </summary>
    Public Sub Inform_Step(ByVal ClassNo As Integer)       'Stepイベントが発生したときの処理
        Dim col As Integer              '列用のカウンタ

        For col = 0 To NoGroup - 1              'DataGridViewの第Ｎ入力ステップ、進度、累積進度のセルに値を設定
            DGV(ClassNo - 1)(col, (TrialCounter(ClassNo - 1) + 1) * 3 - 2).Value = StepData(ClassNo - 1, col, TrialCounter(ClassNo - 1), 0)
            DGV(ClassNo - 1)(col, (TrialCounter(ClassNo - 1) + 1) * 3 - 1).Value = StepData(ClassNo - 1, col, TrialCounter(ClassNo - 1), 1)
            DGV(ClassNo - 1)(col, (TrialCounter(ClassNo - 1) + 1) * 3).Value = StepData(ClassNo - 1, col, TrialCounter(ClassNo - 1), 2)
        Next
        MessageBox.Show("クラス" & ClassNo & "のステップデータが揃いました。", "ステップ結果通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Only notifies the operator; chat begins when btnChtStart_Click sends CHTSTART.
    ''' </summary>
    Public Sub Inform_Chat(ByVal ClassNo As Integer, ByVal TrialNO As Integer)      'Chatイベントが発生したときの処理
        MessageBox.Show("クラス" & ClassNo & "の" & TrialNO & "試行目が終了しました。チャットを開始する場合はチャット開始ボタンを押してください", "チャット開始通知", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
    ''' <summary>
    ''' Each message becomes one line of the form class-group&gt;text in that class's RichTextBox;
    ''' class 2, group B and the text hello append 2-B&gt;hello.
    ''' </summary>
    Public Sub Inform_Msg(ByVal ClassNo As Integer, ByVal GroupName As String, ByVal TrialNo As Integer, ByVal msg As String)      'Msgイベントが発生したときの処理
        RTBX(ClassNo - 1).AppendText(ClassNo & "-" & GroupName & ">" & msg & vbCrLf)
    End Sub
    ''' <summary>
    ''' Both numbers are 1-based: group 1 writes to column A of the Status row 0, and that column is
    ''' then widened to fit the new text.
    ''' </summary>
    Public Sub Inform_Status(ByVal clsno As Integer, ByVal grpno As Integer, ByVal Status As String)
        DGV(clsno - 1)(grpno - 1, 0).Value = Status
        DGV(clsno - 1).AutoResizeColumn(grpno - 1)              'DataGridViewの列の幅を自動測定

    End Sub
    ''' <summary>
    ''' A positive clsno sets just that class's status; 0 or less sets every class whose status is
    ''' above 0 and leaves status-0 classes untouched.
    ''' </summary>
    Private Sub Set_ClassStatus(ByVal clsno As Integer, ByVal stts As Integer)      'ClassStatusを設定するルーチン
        Dim cno As Integer

        If clsno > 0 Then              '指定されたクラスのClassStatusを設定
            ClassStatus(clsno - 1) = stts
        Else                            'すべてのクラスに対してClassStatusを設定
            For cno = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(cno) > 0 Then
                    ClassStatus(cno) = stts
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Moves entered classes (status 1) to running (2); Tag 0 does this for every entered class,
    ''' while Tag n does it only for class n and warns if that class has not entered.
    ''' </summary>
    Private Sub btnExStart_Click(ByVal sender As Object, ByVal e As System.EventArgs)   '実験開始ボタンクリック時の処理１
        Dim clsno As Integer
        ' Tag is read late-bound and compared as a number: the 1-based class number, or 0 for all
        ' classes.
        If sender.tag > 0 Then            '０以外の場合（クラス単位の指定）
            If ClassStatus(sender.tag - 1) = 1 Then     'クラスのエントリーが完了していれば
                Send_AllGroups(CType(sender.tag, Integer), "EXSTART")   '全てのグループに実験開始を送信
                Set_ClassStatus(CType(sender.tag, Integer), 2)          'ClassStatusを実験開始に設定
            Else
                MessageBox.Show("クラス" & sender.tag & "のエントリーは完了していません。まだ，実験を始められません。", "エントリー未完了通知", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else                                            '０の場合（全クラスの指定）
            For clsno = 0 To ClassStatus.GetUpperBound(0)  'エントリーが完了している全てのクラスに
                If ClassStatus(clsno) = 1 Then
                    Send_AllGroups(clsno + 1, "EXSTART")    '全てのグループに実験開始を送信
                    Set_ClassStatus(clsno + 1, 2)           'ClassStatusを実験開始に設定
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Ends the experiment for any class with status above 0, whatever phase it is in, and resets
    ''' it to 0; a single class that has not entered is ignored without a message.
    ''' </summary>
    Private Sub btnExEnd_Click(ByVal sender As Object, ByVal e As System.EventArgs)     '実験終了ボタンクリック時の処理
        Dim clsno As Integer
        If sender.tag > 0 Then            '０以外の場合（クラス単位の指定）
            If ClassStatus(sender.tag - 1) > 0 Then     'クラスがエントリーしていれば
                Send_AllGroups(CType(sender.tag, Integer), "EXEND")     '全てのグループに実験終了を送信
                Set_ClassStatus(CType(sender.tag, Integer), 0)          'ClassStatusを実験終了に設定
            End If

        Else                                            '０の場合（全クラスの指定）
            For clsno = 0 To ClassStatus.GetUpperBound(0)   'エントリーしているすべてのクラスに
                If ClassStatus(clsno) > 0 Then
                    Send_AllGroups(clsno + 1, "EXEND")      '全てのグループに実験終了を送信
                    Set_ClassStatus(clsno + 1, 0)           'ClassStatusを実験終了に設定
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sends CHTSTART to any class with status above 0 and sets status 3, which includes classes
    ''' still at status 1.
    ''' </summary>
    Private Sub btnChtStart_Click(ByVal sender As Object, ByVal e As System.EventArgs)  'チャット開始ボタンクリック時の処理
        Dim clsno As Integer
        If sender.tag > 0 Then            '０以外の場合（クラス単位の指定）
            If ClassStatus(sender.tag - 1) > 0 Then   'クラスがエントリーしていれば
                Send_AllGroups(CType(sender.tag, Integer), "CHTSTART")    '全てのグループにチャット開始を送信
                Set_ClassStatus(CType(sender.tag, Integer), 3)            'ClassStatusをチャット開始に設定
            End If

        Else                                            '０の場合（全クラスの指定）
            For clsno = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(clsno) > 0 Then
                    Send_AllGroups(clsno + 1, "CHTSTART")       '全てのグループにチャット開始を送信
                    Set_ClassStatus(clsno + 1, 3)               'ClassStatsuをチャット開始に設定
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only classes in chat (status 3) get CHTEND, and they return to running (2), so a later chat
    ''' can start or the experiment can end.
    ''' </summary>
    Private Sub btnChtEnd_Click(ByVal sender As Object, ByVal e As System.EventArgs)    'チャット終了ボタンクリック時の処理
        Dim clsno As Integer

        If sender.tag > 0 Then            '０以外の場合（クラス単位の指定）
            If ClassStatus(sender.tag - 1) = 3 Then  'クラスがチャット中であれば
                Send_AllGroups(CType(sender.tag, Integer), "CHTEND")    '全てのグループにチャット終了を送信
                Set_ClassStatus(CType(sender.tag, Integer), 2)          'ClassStatusを実験開始に設定
            End If

        Else                                            '０の場合（全クラスの指定）
            For clsno = 0 To ClassStatus.GetUpperBound(0)
                If ClassStatus(clsno) = 3 Then
                    Send_AllGroups(clsno + 1, "CHTEND")     '全てのグループにチャット終了を送信
                    Set_ClassStatus(clsno + 1, 2)           'ClassStatuを実験開始に設定
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one chat log file per class whose TrialCounter is above 0; the Select maps class
    ''' indexes 0 to 4 onto ChatLog1 to ChatLog5, so a higher index writes nothing.
    ''' </summary>
    Private Sub Output_Log()        'Logファイルを出力するルーチン
        Dim ClNo As Integer
        Dim FName As String

        For ClNo = 0 To MaxNoClass - 1
            FName = Gen_FileName("C", ClNo + 1)                 'ファイル名の生成
            If TrialCounter(ClNo) > 0 Then
                Select Case ClNo                                'クラスごとに
                    Case 0
                        Save_ArrayList(FName, ChatLog1)         'ChatLogをファイルに保存
                    Case 1
                        Save_ArrayList(FName, ChatLog2)
                    Case 2
                        Save_ArrayList(FName, ChatLog3)
                    Case 3
                        Save_ArrayList(FName, ChatLog4)
                    Case 4
                        Save_ArrayList(FName, ChatLog5)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' FileMode.Create overwrites a file of the same name; each entry's ToString is written as one
    ''' line under a header whose first cell is empty, and closing the writer also closes the
    ''' FileStream.
    ''' </summary>
    Private Sub Save_ArrayList(ByVal fname As String, ByVal chatLog As ArrayList)   'ArrayListに追加されたログをCSVファイルとして出力するルーチン
        Dim fout As New FileStream(fname, FileMode.Create)
        Dim sw As New StreamWriter(fout, System.Text.Encoding.GetEncoding("shift_jis"))     '出力ストリームの生成
        Dim cnt As Integer

        sw.WriteLine(",クラス,グループ,メッセージ")
        With chatLog
            For cnt = 0 To .Count - 1
                sw.WriteLine(.Item(cnt).ToString)
            Next
        End With
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes one result file per class whose TrialCounter is above 0, with the prefix S in its
    ''' name.
    ''' </summary>
    Private Sub Output_Result()             'Resultファイル（DataGridViewをシリアライズしたファイル）を出力するルーチン
        Dim ClNo As Integer
        Dim FName As String
        For ClNo = 0 To MaxNoClass - 1
            If TrialCounter(ClNo) > 0 Then
                FName = Gen_FileName("S", ClNo + 1)         'ファイル名の生成
                Save_DataGridView(ClNo + 1, FName)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Exports the three rows of every trial from the grid of class clno (1-based); the Status row
    ''' 0 is not written.
    ''' </summary>
    Private Sub Save_DataGridView(ByVal clno As Integer, ByVal fName As String)          'DataGridViewをシリアライズして出力するルーチン
        Dim itemNames() As String = {"入力ステップ,", "進度,", "累積進度,"}      'ステップ行の項目名の定義
        Dim fout As New FileStream(fName, FileMode.Create)
        Dim sw As New StreamWriter(fout, System.Text.Encoding.GetEncoding("shift_jis"))     'ストリームの作成
        Dim row As Integer
        Dim col As Integer
        Dim spn As Integer
        Dim lstr As String

        Try
            sw.WriteLine(",グループA,グループB,グループC,グループD,グループE")    '列名の出力
            With DGV(clno - 1)                              'DGV(クラスNo-1)に対して
                ' row takes the values 1, 4, 7 and so on, so each pass handles one trial, and row
                ' + spn reaches its step, progress and cumulative rows.
                For row = 1 To .Rows.Count - 1 Step 3       '１行目から最後の行まで
                    For spn = 0 To 2                        'ステップ→進度→累積進度の順に
                        If spn = 0 Then                     '１行目の時は「第Ｎ回」を先頭に
                            ' \ and + bind tighter than &, so this is (row \ 3) + 1: row 1 gives
                            ' 第1回 and row 4 gives 第2回.
                            lstr = "第" & row \ 3 + 1 & "回"
                        Else                                'それ以降は「        」を先頭に（空白１つ２回で１文字分）
                            lstr = "      "
                        End If
                        lstr = lstr & itemNames(spn)        'ステップ行の項目名を追加
                        For col = 0 To .Columns.Count - 1   'A列から最後の列までの値を順に
                            ' CStr turns a Nothing cell into an empty string, so an unfilled cell
                            ' adds neither a value nor a comma and later values shift left; only a
                            ' value in the last column is written without a following comma.
                            If CStr(.Rows(row + spn).Cells(col).Value) <> "" Then     '空文字でなければ
                                lstr = lstr & .Rows(row + spn).Cells(col).Value.ToString    '値を追加
                                If col < .Columns.Count - 1 Then      'E列以外は
                                    lstr = lstr & ","                       'カンマを追加
                                End If      'E列以外
                            End If  '空文字チェック
                        Next    '列のループ
                        sw.WriteLine(lstr)      '行の文字列をファイルに出力
                    Next
                Next    '行のループ
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, "結果ファイル出力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Runs after the Try whether or not writing failed, so the file is released in both cases.
        sw.Close()          'ストリームのクローズ
    End Sub
    ''' <summary>
    ''' Joins t, the class number, a dash and a 14-digit year-month-day-hour-minute-second stamp, as
    ''' in S2- plus 14 digits plus .csv for class 2's results; two calls in the same second with the
    ''' same type and class give the same name.
    ''' </summary>
    Private Function Gen_FileName(ByVal t As String, ByVal clno As Integer) As String           'ファイル名を生成するファンクション
        Dim lstr As String
        Dim Dstr As Date
        Dstr = Date.Now                                     '現在の日付を取得

        'ファイル名は先頭にResult or Chat Logかを示す１文字、続いてクラス番号、続いて年月日時分秒
        lstr = t & clno & "-" & String.Format("{0:0000}{1:00}{2:00}{3:00}{4:00}{5:00}", Dstr.Year, Dstr.Month, Dstr.Day, Dstr.Hour, Dstr.Minute, Dstr.Second) & ".csv"
        Return lstr
    End Function

    ''' <summary>
    ''' clno is 1-based; groups whose slot is Nothing are skipped, so the command reaches only the
    ''' groups of that class that hold a session.
    ''' </summary>
    Public Sub Send_AllGroups(ByVal clno As Integer, ByVal msgString As String)     '全てのクライアントにメッセージを送信するルーチン
        Dim cnt As Integer

        For cnt = 0 To NoGroup - 1
            ' The lock is taken per group, so it is held for one SvWriteLine at a time.
            ' SvSessionList is read here under SyncRoot, and any other code touching it must use
            ' the same lock.
            SyncLock SvSessionList.SyncRoot
                If SvSessionList(clno - 1, cnt) IsNot Nothing Then
                    SvSessionList(clno - 1, cnt).SvWriteLine(msgString)
                End If
            End SyncLock
        Next
    End Sub

    ''' <summary>
    ''' Results and logs are written before Close, while the grids and chat logs are still in
    ''' memory; the names carry the current time, so each exit creates new files.
    ''' </summary>
    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Output_Result()
        Output_Log()
        Me.Close()
    End Sub
End Class
