Imports System.Collections.Concurrent
Imports System.Net.Sockets
Imports System.Text

' The real Form1, run as the program's start runs it, once per test process: the server
' binds port 55555 and keeps it, so each End button test needs a process of its own.
Public Module Server
    Public Const Sep As String = vbTab
    Public ReadOnly Form As Form1 = Start()

    Private Function Start() As Form1
        Dim f As Form1 = Nothing
        Dim shown As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                f = New Form1()
                                AddHandler f.Shown, Sub() shown.Set()
                                Application.Run(f)
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        shown.WaitOne(30000)
        Wait(Function()
                 Try
                     Connect().Close()
                     Return True
                 Catch ex As SocketException
                     Return False
                 End Try
             End Function)
        Return f
    End Function

    Public Function Connect() As TcpClient
        Return New TcpClient("127.0.0.1", 55555)
    End Function

    Public Function OnUI(Of T)(fn As Func(Of T)) As T
        Return CType(Form.Invoke(fn), T)
    End Function

    Public Function Find(Of T As Control)(name As String) As T
        Return OnUI(Function() CType(Form.Controls.Find(name, True)(0), T))
    End Function

    Public Function Cell(cls As Integer, col As Integer, row As Integer) As Object
        Dim g = Find(Of DataGridView)("DataGridView" & cls)
        Return OnUI(Function() g(col, row).Value)
    End Function

    Public Function Wait(cond As Func(Of Boolean)) As Boolean
        For i = 1 To 200
            If cond() Then Return True
            Thread.Sleep(50)
        Next
        Return False
    End Function

    ' Clicks as the operator does, on the button's tab; the click may open a notice, so it
    ' is not waited for.
    Public Sub Click(name As String)
        Dim b = Find(Of Button)(name)
        Form.BeginInvoke(New MethodInvoker(Sub()
                                               Dim tab = TryCast(b.Parent, TabPage)
                                               If tab IsNot Nothing Then CType(tab.Parent, TabControl).SelectedTab = tab
                                               b.PerformClick()
                                           End Sub))
    End Sub

    ' One step round of the five clients; closes the step notice and returns what each got.
    ' Each step waits a moment, as a group does: 002 counts the last trial only after its
    ' PRGRSS and chat notice.
    Public Function Round(cs As Client(), ParamArray steps() As Integer) As String()
        For i = 0 To 4
            Thread.Sleep(100)
            cs(i).Send("STEP", cs(i).Cls, cs(i).Grp, steps(i))
        Next
        Notice("ステップ結果通知")
        Return cs.Select(Function(c) c.NextLine()).ToArray()
    End Function

    ' Clicks End in a fresh folder once every client has left; returns the folder.
    Public Function ClickEnd() As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        Click("btnEnd")
        Assert.True(Wait(Function() Form.IsDisposed), "the window stays open")
        Return dir
    End Function

    Public Function Lines(dir As String, prefix As String) As String()
        Return File.ReadAllLines(Directory.GetFiles(dir, prefix & "-*.csv").Single(), Encoding.GetEncoding("shift_jis"))
    End Function

    ' Waits for the notice with this caption and closes it, as its OK button does.
    Public Sub Notice(caption As String)
        Dim box As Form = Nothing
        Assert.True(Wait(Function()
                             box = OnUI(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = caption))
                             Return box IsNot Nothing
                         End Function), "no notice " & caption)
        box.Invoke(New MethodInvoker(AddressOf box.Close))
    End Sub
End Module

' A group's client program: sends lines, keeps every line the server sends.
Public Class Client
    Implements IDisposable
    Private ReadOnly Tcp As TcpClient = Connect()
    Private ReadOnly Writer As New StreamWriter(Tcp.GetStream(), New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
    Private ReadOnly Lines As New BlockingCollection(Of String)
    Public Cls, Grp As String

    Sub New()
        Dim reader As New StreamReader(Tcp.GetStream(), Encoding.UTF8)
        Dim t As New Thread(Sub()
                                Try
                                    Dim l = reader.ReadLine()
                                    Do While l IsNot Nothing
                                        Lines.Add(l)
                                        l = reader.ReadLine()
                                    Loop
                                Catch
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ' A client that enters class cls as group grp and waits for its Status cell.
    Public Shared Function Enter(cls As Integer, grp As String) As Client
        Dim c As New Client With {.Cls = cls, .Grp = grp}
        c.Send("ENTRY", cls, grp)
        Assert.True(Wait(Function() "ENTRY".Equals(c.Status)), "no ENTRY " & cls & grp)
        Return c
    End Function

    ' Groups A to E of class cls; closes the entry notice.
    Public Shared Function EnterAll(cls As Integer) As Client()
        Dim cs = "ABCDE".Select(Function(g) Enter(cls, g)).ToArray()
        Notice("エントリー完了通知")
        Return cs
    End Function

    Public Function Status() As Object
        Return Cell(Cls, Asc(Grp) - Asc("A"), 0)
    End Function

    Public Sub Send(ParamArray fields() As Object)
        Writer.WriteLine(String.Join(Sep, fields))
    End Sub

    Public Function NextLine() As String
        Dim l As String = Nothing
        Lines.TryTake(l, 20000)
        Return l
    End Function

    ' True when the server sent nothing more within half a second.
    Public Function Silent() As Boolean
        Dim l As String = Nothing
        Return Not Lines.TryTake(l, 500)
    End Function

    ' Closes the connection; for an entered group, waits until the server has freed its slot.
    Public Sub Dispose() Implements IDisposable.Dispose
        Tcp.Client.Shutdown(SocketShutdown.Both)
        Tcp.Close()
        If Cls IsNot Nothing Then
            Assert.True(Wait(Function() "Down".Equals(Status())), "no Down " & Cls & Grp)
            Thread.Sleep(200)
        End If
    End Sub
End Class
