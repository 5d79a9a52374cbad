''' <summary>
''' Holds the server's shared state, indexed by class (0 to MaxNoClass-1) and group (0 to
''' NoGroup-1): the connected sessions, per-trial step data, trial counters, per-class status, five
''' synchronized chat logs and a system log. Session threads update the arrays under SyncLock on
''' their SyncRoot. The delegates let those threads run message boxes and grid updates on the form's
''' thread through Invoke.
''' </summary>
Module Module1

    Public Const NoTrial As Integer = 10
    Public Const MaxNoClass As Integer = 5
    Public NoClass As Integer
    Public Const NoGroup As Integer = 5
    Public Const NoStep As Integer = 5
    Public Const MaxStep As Integer = 5
    Public Const Splitter As String = vbTab 'data spliter

    Public TrialCounter(MaxNoClass - 1) As Integer
    ''' <summary>
    ''' The last index holds three values for each group and trial: 0 is the step the client sent, 1
    ''' is the progress computed from it, and 2 is the running total of progress.
    ''' </summary>
    Public StepData(MaxNoClass - 1, NoGroup - 1, NoTrial - 1, 2) As Integer
    Public SvSessionList(MaxNoClass - 1, NoGroup - 1) As SvSessionClass
    Public ClassStatus(MaxNoClass - 1) As Integer

    Public ChatLog1 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog2 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog3 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog4 As ArrayList = ArrayList.Synchronized(New ArrayList)
    Public ChatLog5 As ArrayList = ArrayList.Synchronized(New ArrayList)

    Public ExEndFlag(MaxNoClass - 1) As Boolean

    Public SysLog As New ArrayList
    Public PauseTime As Integer() = {3, 6, 10}

    Public Delegate Function MsgDelegate(ByVal owner As IWin32Window, ByVal s As String, ByVal cptn As String, ByVal btn As MessageBoxButtons, ByVal icn As MessageBoxIcon) As Object
    Public Delegate Sub RTBDelegate(ByVal i As Integer, ByVal j As String, ByVal s As String)
    Public Delegate Sub btnDelegate(ByVal btnObj As Button, ByVal OnOff As Boolean)
    Public Delegate Sub iDGVDelegate(ByVal m As Integer, ByVal jColumn As Integer, ByVal iRow As Integer, ByVal i As Integer) 'DATAGRID
    Public Delegate Sub sDGVDelegate(ByVal m As Integer, ByVal jColumn As Integer, ByVal iRow As Integer, ByVal s As String)

End Module
