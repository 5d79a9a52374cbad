' The End button closes the window for good: this class runs in a test process of its own.
Public Class EndButtonTests

    <Fact>
    Public Sub EndButtonWritesTheGridAndTheChatLog()
        Dim cs = Client.EnterAll(1)
        ' Trials 1 to 3; in the third, all five groups pick step 5, so each gets progress 0.
        Round(cs, 1, 2, 3, 4, 5)
        Round(cs, 1, 1, 2, 2, 3)
        Round(cs, 5, 5, 5, 5, 5)
        Notice("チャット開始通知")
        Click("btnChtStart1")
        For Each c In cs
            Assert.StartsWith("ALLDATA", c.NextLine())
            Assert.Equal("CHTSTART", c.NextLine())
        Next
        cs(1).Send("MSG", 3, 1, "B", "hello")
        For Each c In cs
            Assert.EndsWith("hello", c.NextLine())
            c.Dispose()
        Next
        Dim dir = ClickEnd()
        Dim s = Lines(dir, "S1")
        Assert.Contains("第1回入力ステップ,1,2,3,4,5", s)
        ' Trial 1 plus trial 2 per group: 1+1, 2+1, 3+2, 4+2, 5+3.
        Assert.Contains("      累積進度,2,3,5,6,8", s)
        Assert.Contains("      進度,0,0,0,0,0", s)
        Assert.Contains("第3回試行,1,B,hello", Lines(dir, "C1"))
        Dim log = Lines(dir, "SysLog99")
        ' The system log keeps each received and sent line whole, tab separators included, after
        ' the direction, class and group.
        Assert.Contains(log, Function(l) l.EndsWith(" Rcv1-B>MSG" & Sep & "3" & Sep & "1" & Sep & "B" & Sep & "hello"))
        Assert.Contains(log, Function(l) l.EndsWith(" Send1-A>PRGRSS" & Sep & "1"))
    End Sub
End Class
