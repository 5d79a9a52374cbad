' The End button closes the window for good: each class here runs in a test process of its own.
Public Class EndButtonTests

    <Fact>
    Public Sub EndButtonWritesTheGridAndTheChatLog()
        Dim cs = Client.EnterAll(1)
        Round(cs, 1, 2, 3, 4, 5)
        Round(cs, 1, 1, 2, 2, 3)
        ' Trial 3 puts all five groups at step 5, so each gets progress 0 and the cumulative row
        ' keeps trials 1 plus 2.
        Round(cs, 5, 5, 5, 5, 5)
        Notice("チャット開始通知")
        Click("btnChtStart1")
        For Each c In cs
            Assert.StartsWith("ALLDATA", c.NextLine())
            Assert.Equal("CHTSTART", c.NextLine())
        Next
        ' Its first field, 3, appears as the trial in the chat log's 第3回試行 row.
        cs(1).Send("MSG", 3, 1, "B", "hello")
        For Each c In cs
            Assert.EndsWith("hello", c.NextLine())
            c.Dispose()
        Next
        Dim dir = ClickEnd()
        Dim s = Lines(dir, "S1")
        Assert.Contains("第1回入力ステップ,1,2,3,4,5", s)
        Assert.Contains("      累積進度,2,3,5,6,8", s)
        Assert.Contains("      進度,0,0,0,0,0", s)
        Assert.Contains("第3回試行,1,B,hello", Lines(dir, "C1"))
    End Sub
End Class

''' <summary>
''' Only class 2 enters in this process, so the one entered class has a number above the count of
''' entered classes; End must still write S2 and C2.
''' </summary>
Public Class EndButtonOnlyClass2Tests

    <Fact>
    Public Sub EndButtonSavesAClassAboveTheCountOfEnteredClasses()
        Dim cs = Client.EnterAll(2)
        Round(cs, 1, 2, 3, 4, 5)
        cs(0).Send("MSG", 1, 2, "A", "hi")
        For Each c In cs
            c.NextLine()
            c.Dispose()
        Next
        Dim dir = ClickEnd()
        Assert.Contains("第1回入力ステップ,1,2,3,4,5", Lines(dir, "S2"))
        Assert.EndsWith(",2,A,hi", Lines(dir, "C2").Last())
    End Sub
End Class
