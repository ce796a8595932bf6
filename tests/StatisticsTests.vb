Imports System.IO

' Job 21: the 库存统计 form.
Public Class StatisticsTests
    ''' <summary>
    ''' Seeds a 食品 category and three stock rows that differ in sales, promotion, lending, available
    ''' count and expiry. A001 has sold 2 of 10 and expires in a year. A002 is promoted, has 0
    ''' available and has 3 lent with 2 still out, expiring in 30 days. B001 is 食品 and expired
    ''' yesterday.
    ''' </summary>
    Private Shared Sub AddStock()
        AddRow("产品类别", "类别名称", "食品", "折扣", 0.8)
        AddRow("库存统计", "产品编号", "A001", "产品名称", "毛巾", "产品类别", "日用品", "销售单价", 20, "促销", False, "销售数量", 2, "入库数量", 10, "可用数量", 8, "剩余数量", 8, "借出数量", 0, "归还数量", 0, "未还数量", 0, "有效期至", Date.Today.AddDays(365))
        AddRow("库存统计", "产品编号", "A002", "产品名称", "牙刷", "产品类别", "日用品", "销售单价", 5, "促销", True, "销售数量", 0, "入库数量", 3, "可用数量", 0, "剩余数量", 0, "借出数量", 3, "归还数量", 1, "未还数量", 2, "有效期至", Date.Today.AddDays(30))
        AddRow("库存统计", "产品编号", "B001", "产品名称", "饼干", "产品类别", "食品", "销售单价", 8, "促销", False, "销售数量", 1, "入库数量", 6, "可用数量", 5, "剩余数量", 5, "借出数量", 0, "归还数量", 0, "未还数量", 0, "有效期至", Date.Today.AddDays(-1))
    End Sub

    ''' <summary>
    ''' A row with no 产品编号 falls back to its first cell joined with 产品类别, so subtotal and total rows
    ''' read as "日用品 小计:" or "总计:".
    ''' </summary>
    Private Shared Function Shown() As String
        Dim grid = DirectCast(C("库存统计", "Table1").BaseControl, DataGridView)
        Return String.Join(",", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) If(r.Cells("产品编号").Value, r.Cells(0).Value & r.Cells("产品类别").Value)))
    End Function

    <Fact>
    Public Sub EachStatisticLoadsItsRowsWithSubtotals()
        Ui.Run(
            Sub()
                AddStock()
                Login()
                Click("主界面", "Button3")
                ' 食品 comes from AddStock; 日用品 is already in the fresh data.
                Assert.Equal("日用品|食品", C("库存统计", "ComboBox1").ComboList)
                ' The grid stays empty until a statistic button is clicked.
                Assert.Equal(0, Tables("库存统计").Rows.Count)
                ' Each entry holds the button, the text expected in 统计类型 and the row sequence,
                ' checked against AddStock. 快过期 takes A002 (30 days) and B001 (expired) but not
                ' A001 (365 days). 零库存 and 未还 take only A002 (0 available, 2 out). 促销 and 借出
                ' bracket the category in their subtotal.
                For Each x In {"销售统计|销售统计|A001,日用品 小计:,B001,食品 小计:,总计:", "Button3|快过期商品统计|A002,日用品 小计:,B001,食品 小计:,总计:",
                               "Button7|促销统计|A002,[ 日用品 ] 小计:,总计:", "已过期统计|已过期商品统计|B001,食品 小计:,总计:",
                               "借销存统计|借销存统计|A001,A002,日用品 小计:,B001,食品 小计:,总计:", "未还统计|未还统计|A002,日用品 小计:,总计:",
                               "零库存统计|0库存统计|A002,日用品 小计:,总计:", "借出统计|借出统计|A002,[ 日用品 ] 小计:,总计:"}
                    Dim p = x.Split("|"c)
                    ' A name containing an apostrophe matches no product, so only the 总计: row may
                    ' remain.
                    C("库存统计", "TextBox2").Text = "Tom's"
                    Click("库存统计", p(0))
                    Assert.Equal("总计:", Shown())
                    C("库存统计", "TextBox2").Text = ""
                    Click("库存统计", p(0))
                    ' Contains is used because the label may hold more than the statistic's name.
                    Assert.Contains(p(1), C("库存统计", "统计类型").Text)
                    Assert.Equal(p(2), Shown())
                Next
                Dim grid = DirectCast(C("库存统计", "Table1").BaseControl, DataGridView)
                ' The grid is left from the last statistic, 借出统计, with rows A002, its subtotal and
                ' the total.
                Assert.Equal({"产品编号", "产品类别", "产品名称", "促销", "零售单价"}, grid.Columns.Cast(Of DataGridViewColumn).Take(5).Select(Function(c) c.Name))
                Assert.Equal(80, grid.Columns(0).Width)
                ' A002's 零售单价 shows its 销售单价 of 5.
                Assert.Equal(5.0, grid.Rows(0).Cells("零售单价").Value)
                ' Row 2 is 总计:, whose 借出数量 of 3 is A002's alone.
                Assert.Equal(3.0, grid.Rows(2).Cells("借出数量").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub CategoryCodeAndNameNarrowTheRows()
        Ui.Run(
            Sub()
                AddStock()
                Login()
                Click("主界面", "Button3")
                C("库存统计", "ComboBox1").Text = "日用品"
                Click("库存统计", "借销存统计")
                Assert.Equal("A001,A002,日用品 小计:,总计:", Shown())
                ' "02" keeps A002 and drops A001.
                C("库存统计", "TextBox1").Text = "02"
                Click("库存统计", "借销存统计")
                Assert.Equal("A002,日用品 小计:,总计:", Shown())
                C("库存统计", "ComboBox1").Text = ""
                C("库存统计", "TextBox1").Text = ""
                ' The category and code filters are cleared first, so only the name filter "饼"
                ' picks 饼干 (B001).
                C("库存统计", "TextBox2").Text = "饼"
                Click("库存统计", "销售统计")
                Assert.Equal("B001,食品 小计:,总计:", Shown())
            End Sub)
    End Sub

    <Fact>
    Public Sub ExportNeedsRightAndRows()
        Ui.Run(
            Sub()
                AddStock()
                Login()
                Click("主界面", "Button3")
                Click("库存统计", "生成报表")
                ' Before any statistic has run, the report is refused with a message.
                Assert.Equal({"你尚未统计数据,不能生成报表!"}, Messages)
                Click("库存统计", "借出统计")
                ' Deleting the file first proves the next click wrote it.
                File.Delete(Path.Combine("excel", "test.xls"))
                Click("库存统计", "生成报表")
                Assert.True(File.Exists(Path.Combine("excel", "test.xls")))
                ' The admin's 生成报表 right is revoked and saved; the grid still has rows, so the
                ' refusal comes from the right alone.
                DataTables("账户管理").Find("[用户账号] = 'admin'")("生成报表") = False
                DataTables("账户管理").Save()
                Click("库存统计", "生成报表")
                Assert.Equal("对不起!您没有生成报表的权限!", Messages.Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub FocusHintsDigitFilterAndClose()
        Ui.Run(
            Sub()
                Login()
                Click("主界面", "Button3")
                Dim f = Forms("库存统计").BaseForm
                ' Each input shows its own hint picture while focused and hides it on leaving.
                f.ActiveControl = C("库存统计", "ComboBox1").BaseControl
                Assert.True(C("库存统计", "PictureBox3").Visible)
                f.ActiveControl = C("库存统计", "TextBox1").BaseControl
                Assert.False(C("库存统计", "PictureBox3").Visible)
                Assert.True(C("库存统计", "PictureBox4").Visible)
                ' The code box rejects letters and accepts digits.
                Assert.False(Key("库存统计", "TextBox1", "a"c))
                Assert.True(Key("库存统计", "TextBox1", "5"c))
                f.ActiveControl = C("库存统计", "TextBox2").BaseControl
                Assert.False(C("库存统计", "PictureBox4").Visible)
                Click("库存统计", "关闭")
                Assert.False(Forms("库存统计").Opened)
            End Sub)
    End Sub
End Class
