''' <summary>
''' Drives the live server window from outside, with TCP clients on the harness's port and with the
''' window's own buttons, grids and notice boxes. Every test shares one Form1, so each disposes all
''' the clients it makes. Dispose waits until the group's Status cell reads Down, which frees the
''' slot for a later test in the same class. Fields go out joined by ":". Replies are taken in
''' arrival order from each client's queue with NextLine, or shown absent with Silent.
''' </summary>
Public Class ServerTests

    <Fact>
    Public Sub StartShowsFiveClassTabsAndAcceptsClients()
        Dim tabs = Find(Of TabControl)("TabControl1")
        Assert.Equal(5, OnUI(Function() tabs.TabPages.Count))
        For cls = 1 To 5
            Dim g = Find(Of DataGridView)("DataGridView" & cls)
            ' A trial takes three rows, the third holding cumulative progress (trial 3 at row 9,
            ' trial 10 at rows 28 to 30), so rows 1 to 30 hold ten trials; row 0 is the Status row
            ' Client.Status reads.
            Assert.Equal(31, OnUI(Function() g.RowCount))
            Assert.Equal(5, OnUI(Function() g.ColumnCount))
        Next
        ' This client never sends ENTRY, so Cls stays Nothing and Dispose just closes the socket
        ' without a Down wait.
        Using c As New Client()
        End Using
    End Sub

    <Fact>
    Public Sub EntryOfAllFiveGroupsLetsTheClassStart()
        Dim cs = Client.EnterAll(2)
        Click("btnExStart2")
        For Each c In cs
            Assert.Equal("EXSTART", c.NextLine())
            c.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub EntryIsRefusedForATakenSlotOrAClassOutOfRange()
        Using a = Client.Enter(5, "A"), b = Client.Enter(5, "B")
            Using second As New Client()
                second.Send("ENTRY", 5, "A")
                ' a holds slot 5-A, so this ENTRY gets EERR echoing the class and group requested;
                ' class 6 below, past the five tabs, is refused the same way.
                Assert.Equal("EERR" & Sep & "5" & Sep & "A", second.NextLine())
            End Using
            ' The pause gives the server time to handle the refused client's departure; A must
            ' still read ENTRY and still get b's chat.
            Thread.Sleep(500)
            Assert.Equal("ENTRY", a.Status())
            b.Send("MSG", 0, 5, "B", "hi")
            Assert.Equal(String.Join(Sep, "MSG", 0, 5, "B", "hi"), a.NextLine())
        End Using
        Using c As New Client()
            c.Send("ENTRY", 6, "A")
            Assert.Equal("EERR" & Sep & "6" & Sep & "A", c.NextLine())
        End Using
    End Sub

    <Fact>
    Public Sub StepRoundsSendProgressFillTheGridAndRankAfterTrials3And6And10()
        Dim cs = Client.EnterAll(3)
        ' In trial 1 each group's progress is exactly the step it sent, 1 to 5.
        Assert.Equal({"1", "2", "3", "4", "5"}.Select(Function(p) "PRGRSS" & Sep & p), Round(cs, 1, 2, 3, 4, 5))
        For Each row In {1, 2, 3}
            Assert.Equal({1, 2, 3, 4, 5}, Enumerable.Range(0, 5).Select(Function(col) CInt(Cell(3, col, row))))
        Next
        ' Round reads trial 2's PRGRSS lines without checking them; the totals below imply
        ' progress 1 1 2 2 3.
        Round(cs, 1, 1, 2, 2, 3)
        ' Two groups at step 5, where Calc_Progress allows one, both get 0.
        Assert.Equal({"1", "0", "0", "2", "3"}.Select(Function(p) "PRGRSS" & Sep & p), Round(cs, 1, 5, 5, 2, 3))
        ' Cumulative progress 3 3 5 8 11: A and B share rank 4.
        Dim all = String.Join(Sep, "ALLDATA", 4, 3, 4, 3, 3, 5, 2, 8, 1, 11)
        ' ALLDATA holds rank then cumulative progress for A to E; each total is trials 1 to 3
        ' summed: A 1+1+1, B 2+1+0, C 3+2+0, D 4+2+2, E 5+3+3.
        Assert.All(cs, Sub(c) Assert.Equal(all, c.NextLine()))
        ' Closing it here lets the wait after trial 6 find that trial's notice rather than this
        ' one with the same caption.
        Notice("チャット開始通知")
        Assert.Equal({3, 3, 5, 8, 11}, Enumerable.Range(0, 5).Select(Function(col) CInt(Cell(3, col, 9))))
        ' Trials 4 to 10 at steps 1 to 5, ranked again after trials 6 and 10.
        For t = 4 To 10
            Round(cs, 1, 2, 3, 4, 5)
            If t = 6 Then
                ' Trials 4 to 6 add 3, 6, 9, 12, 15 to 3 3 5 8 11, so 6 9 14 20 26, all distinct,
                ' ranked 5 down to 1.
                all = String.Join(Sep, "ALLDATA", 5, 6, 4, 9, 3, 14, 2, 20, 1, 26)
                Assert.All(cs, Sub(c) Assert.Equal(all, c.NextLine()))
                Notice("チャット開始通知")
            End If
        Next
        ' Trials 7 to 10 add four more rounds of 1 to 5: 6+4, 9+8, 14+12, 20+16, 26+20.
        all = String.Join(Sep, "ALLDATA", 5, 10, 4, 17, 3, 26, 2, 36, 1, 46)
        Assert.All(cs, Sub(c) Assert.Equal(all, c.NextLine()))
        ' Trial 10 fills the grid's last three rows, 28 to 30.
        For Each row In {28, 29}
            Assert.Equal({1, 2, 3, 4, 5}, Enumerable.Range(0, 5).Select(Function(col) CInt(Cell(3, col, row))))
        Next
        Assert.Equal({10, 17, 26, 36, 46}, Enumerable.Range(0, 5).Select(Function(col) CInt(Cell(3, col, 30))))
        For Each c In cs
            c.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub ChatMessageGoesToEveryGroupAndTheMonitor()
        Using a = Client.Enter(4, "A"), b = Client.Enter(4, "B")
            b.Send("MSG", 0, 4, "B", "hello")
            Dim msg = String.Join(Sep, "MSG", 0, 4, "B", "hello")
            Assert.Equal(msg, a.NextLine())
            Assert.Equal(msg, b.NextLine())
            Dim box = Find(Of RichTextBox)("RichTextBox4")
            Assert.Contains("4-B>hello", OnUI(Function() box.Text))
            ' A text that holds the separator reaches the groups and the monitor whole.
            Dim text = "at 12" & Sep & "30"
            b.Send("MSG", 0, 4, "B", text)
            Assert.Equal(String.Join(Sep, "MSG", 0, 4, "B", text), a.NextLine())
            Assert.True(Wait(Function() OnUI(Function() box.Text).Contains("4-B>" & text)), "monitor")
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectShowsDownAndFreesTheSlot()
        ' Dispose waits for Down; the second entry of C finds the slot free.
        Client.Enter(4, "C").Dispose()
        Client.Enter(4, "C").Dispose()
    End Sub

    <Fact>
    Public Sub UnknownCommandShowsTheErrorBox()
        Using c As New Client()
            c.Send("HELLO")
            Notice("受信コマンドエラー")
        End Using
    End Sub

    <Fact>
    Public Sub ExperimentButtonsFollowTheClassStatus()
        Dim a = Client.Enter(1, "A")
        Click("btnExStart1")
        Notice("エントリー未完了通知")
        ' With only A entered, the start click brought up the notice above and sent A nothing.
        Assert.True(a.Silent())
        Dim cs = {a}.Concat("BCDE".Select(Function(g) Client.Enter(1, g))).ToArray()
        Notice("エントリー完了通知")
        Click("btnExStart1")
        Assert.All(cs, Sub(c) Assert.Equal("EXSTART", c.NextLine()))
        ' The 0 buttons reach class 1 as well: this end click sends EXEND to every group.
        Click("btnExEnd0")
        Assert.All(cs, Sub(c) Assert.Equal("EXEND", c.NextLine()))
        ' An ended class gets nothing more.
        Click("btnExStart1")
        Notice("エントリー未完了通知")
        Click("btnExStart0")
        Click("btnExEnd0")
        Click("btnExEnd1")
        ' No click on the ended class, through its own buttons or the 0 ones, sends the groups
        ' anything.
        Assert.All(cs, Sub(c) Assert.True(c.Silent()))
        ' A group that enters again completes the entry anew.
        cs(0).Dispose()
        cs(0) = Client.Enter(1, "A")
        Notice("エントリー完了通知")
        Click("btnExStart0")
        Assert.All(cs, Sub(c) Assert.Equal("EXSTART", c.NextLine()))
        Click("btnExEnd1")
        Assert.All(cs, Sub(c) Assert.Equal("EXEND", c.NextLine()))
        For Each c In cs
            c.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub ChatButtonsFollowTheClassStatus()
        Dim cs = Client.EnterAll(3)
        Click("btnChtEnd3")
        Assert.All(cs, Sub(c) Assert.True(c.Silent()))
        Click("btnChtStart3")
        Assert.All(cs, Sub(c) Assert.Equal("CHTSTART", c.NextLine()))
        Click("btnChtEnd3")
        Assert.All(cs, Sub(c) Assert.Equal("CHTEND", c.NextLine()))
        Click("btnChtStart0")
        Assert.All(cs, Sub(c) Assert.Equal("CHTSTART", c.NextLine()))
        Click("btnChtEnd0")
        Assert.All(cs, Sub(c) Assert.Equal("CHTEND", c.NextLine()))
        Click("btnExEnd3")
        Assert.All(cs, Sub(c) Assert.Equal("EXEND", c.NextLine()))
        Click("btnChtStart3")
        Click("btnChtStart0")
        ' Once EXEND is sent, neither chat start button reaches class 3.
        Assert.All(cs, Sub(c) Assert.True(c.Silent()))
        For Each c In cs
            c.Dispose()
        Next
    End Sub
End Class
