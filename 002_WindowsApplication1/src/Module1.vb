''' <summary>
''' Holds the state that every server session reads and writes: trial counters per class, a step
''' table indexed by class, group, trial and field, the grid of sessions, class status and one chat
''' log per class. Arrays are sized from the constants, so classes and groups are stored 0-based
''' while sessions work with 1-based numbers.
''' </summary>
Module Module1
    Public Const NoTrial As Integer = 10 '最大試行数
    Public Const MaxNoClass As Integer = 5 '最大クラス数
    Public Const NoGroup As Integer = 5 'グループ数
    Public Const NoStep As Integer = 5 'ステップ数
    Public Const MaxStep As Integer = 5
    Public Const Splitter As String = ":"
    Public NoClass As Integer   '現在のクラス数

    ''' <summary>
    ''' Each value is a 1-based trial number after which Process_Step broadcasts ALLDATA, so the
    ''' counts here must not exceed NoTrial.
    ''' </summary>
    Public PauseTime() As Integer = {3, 6, 10} '一斉送信回数

    Public TrialCounter(MaxNoClass - 1) As Integer
    '試行カウンタ,トランザクション単位

    Public StepData(MaxNoClass - 1, NoGroup - 1, NoTrial - 1, 2) As Integer
    'ステップデータ,トランザクション単位
    '0:ステップ番号
    '1:ステップ進行数
    '2:累積進行数

    Public SvSessionList(MaxNoClass - 1, NoGroup - 1) As SvSessionClass
    'セッションリスト

    Public ClassStatus(MaxNoClass - 1) As Integer '0:init,1:start,2:end
    Public ChatLog1 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog2 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog3 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog4 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog5 As ArrayList = ArrayList.Synchronized(New ArrayList)
    '各クラスのチャットログ
    'クラスの終了フラグ
    Public ExEndFlag(MaxNoClass - 1) As Boolean
End Module
