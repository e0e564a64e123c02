''' <summary> The jobs of UCActPayDtlTrl on the example page, each on its own activity. </summary>
Public Class UCActPayDtlTrlTests

    ''' <summary> Adds lines on activity acmNo, one per amount, and saves them. </summary>
    Private Shared Function SavedLines(ByVal acmNo As Integer, ParamArray amounts As String()) As Browser
        Dim page As New Browser(acmNo)
        page.Click("BtnAdd")
        ' The add already shows one empty row, so only amounts.Length - 1 more are requested.
        ' Three amounts, for example, ask for 2 extra rows.
        If amounts.Length > 1 Then
            page.SetField("TBRowQty", (amounts.Length - 1).ToString)
            page.Click("BtnAddRow")
        End If
        For i = 0 To amounts.Length - 1
            page.SetRow("acdMoney", i, amounts(i))
        Next
        page.Click("BtnSave")
        Return page
    End Function

    <Fact>
    Public Sub AddShowsNewLinesNumberedAfterTheLargest()
        Dim page As New Browser(101)
        page.Click("BtnAdd")
        ' Activity 101 has no stored lines, so numbering starts at 1. BtnAddRow with a quantity of
        ' 2 then continues with 2 and 3.
        Assert.Equal({"1"}, page.Column("acdNo"))
        Assert.Equal({""}, page.Column("acdMoney"))
        Assert.True(page.Editable("acdMoney"))

        page.SetField("TBRowQty", "2")
        page.Click("BtnAddRow")
        Assert.Equal({"1", "2", "3"}, page.Column("acdNo"))

        ' A quantity of 0 still adds one row, taking the numbers from 3 to 4.
        page.SetField("TBRowQty", "0")
        page.Click("BtnAddRow")
        Assert.Equal({"1", "2", "3", "4"}, page.Column("acdNo"))

        page.SetRow("acdMoney", 3, "250")
        page.SetField("TBRowQty", "1")
        ' With the copy box ticked, the new row takes the last row's amount. The 250 typed in row
        ' 4 reappears in row 5.
        page.SetField("CBCopyLastData", "on")
        page.Click("BtnAddRow")
        Assert.Equal({"1", "2", "3", "4", "5"}, page.Column("acdNo"))
        Assert.Equal({"", "", "", "250", "250"}, page.Column("acdMoney"))
    End Sub

    <Fact>
    Public Sub SaveStoresTheLinesNotTickedStampedWithTheLineNumber()
        Dim page As New Browser(102)
        page.SetField("TBAcpTrlNo", "3")
        page.Click("BtnAdd")
        page.SetField("TBRowQty", "2")
        page.Click("BtnAddRow")
        page.SetRow("acdMoney", 0, "1200.4")
        page.SetRow("acdMoney", 1, "300")
        page.SetRow("acdMoney", 2, "99")
        ' The ticked third row (99) is left out of the save. The total 1200.4 + 300 = 1500.4 is
        ' shown as "1,500".
        page.SetRow("Del", 2, "on")
        page.Click("BtnSave")

        Assert.Equal("", page.Message)
        Assert.Equal({"1", "2"}, page.Column("acdNo"))
        Assert.Equal({"1200.4", "300"}, page.Column("acdMoney"))
        ' The line number typed in TBAcpTrlNo, 3, reaches the control through the page's
        ' GetAcpTrlNo handler and is stamped on every saved line.
        Assert.Equal({"3", "3"}, page.Column("acpTrlNo"))
        Assert.Equal({"1,500"}, page.Column("TrlTotalMoney"))
        Assert.False(page.Editable("acdMoney"))
    End Sub

    <Fact>
    Public Sub EditAndSaveReplacesTheStoredLines()
        Dim page = SavedLines(103, "100", "200")
        page.Click("BtnEdit")
        Assert.True(page.Editable("acdMoney"))
        page.SetRow("acdMoney", 1, "700")
        page.SetRow("Del", 0, "on")
        page.Click("BtnSave")

        Assert.Equal({"2"}, page.Column("acdNo"))
        Assert.Equal({"700"}, page.Column("acdMoney"))
        Assert.Equal({"700"}, page.Column("TrlTotalMoney"))
    End Sub

    <Fact>
    Public Sub DeleteLeavesNoLines()
        Dim page = SavedLines(104, "5")
        page.Click("BtnDelete")
        Assert.Empty(page.Column("acdNo"))
        ' With no lines, the total still shows 0 rather than disappearing.
        Assert.Equal({"0"}, page.Column("TrlTotalMoney"))
    End Sub

    <Fact>
    Public Sub CancelAfterChangesShowsTheStoredLines()
        Dim page = SavedLines(105, "5")
        page.Click("BtnEdit")
        page.SetRow("acdMoney", 0, "9")
        ' Both the unsaved amount 9 and the extra row are thrown away by the cancel.
        page.Click("BtnAddRow")
        page.Click("BtnCancel")
        Assert.Equal({"1"}, page.Column("acdNo"))
        Assert.Equal({"5"}, page.Column("acdMoney"))
        Assert.False(page.Editable("acdMoney"))
    End Sub

    <Fact>
    Public Sub SaveWithNoLinesIsRefusedAndWritesNothing()
        Dim page As New Browser(106)
        page.Click("BtnAdd")
        page.SetRow("Del", 0, "on")
        page.Click("BtnSave")
        ' With every row ticked, the collector gathers nothing, and the save is refused with its
        ' message.
        Assert.Equal("資料收集器並沒有收集到資料。", page.Message)
        page.Click("BtnCancel")
        Assert.Empty(page.Column("acdNo"))
    End Sub

    <Fact>
    Public Sub AFailedSaveRollsBackEveryLine()
        Dim page As New Browser(107)
        page.Click("BtnAdd")
        page.Click("BtnAddRow")
        page.SetRow("Del", 0, "on")
        page.SetRow("acdMoney", 1, "20")
        page.Click("BtnSave")
        Assert.Equal({"2"}, page.Column("acdNo"))

        ' Line 1 inserts, line 2 is stored already: the save fails and line 1 goes too.
        page = SavedLines(107, "10", "30")
        ' A non-empty message means SaveData threw and the page caught it.
        Assert.NotEqual("", page.Message)
        page.Click("BtnCancel")
        Assert.Equal({"2"}, page.Column("acdNo"))
        Assert.Equal({"20"}, page.Column("acdMoney"))
    End Sub
End Class
