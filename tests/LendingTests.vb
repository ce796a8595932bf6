Imports System.IO

' Jobs 17-20: 借货, 还货, 撤销还货 and 未还货.
Public Class LendingTests
    ''' <summary>
    ''' Returns the first persisted row that matches a DataTable filter expression, or Nothing when
    ''' no row matches. An empty filter matches every row, so Row(table, "") gives the first stored
    ''' row.
    ''' </summary>
    Private Shared Function Row(table As String, filter As String) As System.Data.DataRow
        Return Stored(table).Select(filter).FirstOrDefault()
    End Function

    ' The 还货 grid's 总计 row: 未还数量 and 小计.
    Private Shared Function Total() As Object()
        ' The grid's last row is read as the 总计 row. With AddLoans the expected values are 未还数量 3
        ' + 2 = 5 and 小计 54 + 16 = 70.
        Dim view = DirectCast(C("还货", "Table1").BaseControl, DataGridView)
        Dim last = view.Rows(view.Rows.Count - 1)
        Return {last.Cells("未还数量").Value, last.Cells("小计").Value}
    End Function

    ''' <summary>
    ''' Sets the grid's current cell to column 0 of the given row. The tests use this to select a
    ''' row the way a user click would.
    ''' </summary>
    Private Shared Sub Pick(form As String, grid As String, index As Integer)
        Dim view = DirectCast(C(form, grid).BaseControl, DataGridView)
        view.CurrentCell = view.Rows(index).Cells(0)
    End Sub

    ' 张三 borrowed 3 of A001 (price 20, discount 0.9, deposit 54), 李四 2 of B001 (食品, price 10).
    Private Shared Sub AddLoans(Optional due As Integer = 60)
        ' A001 comes from AddProduct. The later tests show its default stock as 10 at price 20
        ' with discount 0.9. Its counters are then overwritten to match a loan of 3: 可用 10 - 3 =
        ' 7, deposit 3 × 20 × 0.9 = 54.
        AddProduct("A001")
        AddRow("库存统计", "产品编号", "B001", "产品名称", "饼干", "产品类别", "食品", "销售单价", 10, "可用数量", 5, "剩余数量", 5, "借出数量", 2, "未还数量", 2, "归还数量", 0, "产品押金", 16)
        Dim a = DataTables("库存统计").Find("[产品编号] = 'A001'")
        a("可用数量") = 7 : a("剩余数量") = 7 : a("借出数量") = 3 : a("未还数量") = 3 : a("产品押金") = 54
        DataTables("库存统计").Save()
        ' 张三's loan starts 40 days ago and ends due - 40 days from today. With the default due of
        ' 60 it is due in 20 days. With due 10 it became overdue 30 days ago, which makes it the
        ' only row the 未还货 form lists.
        AddRow("借货记录", "业主姓名", "张三", "产品编号", "A001", "产品名称", "毛巾A001", "产品类别", "日用品", "借货单价", 20, "折扣", 0.9, "借出数量", 3, "未还数量", 3, "归还数量", 0,
               "借货日期", Date.Today.AddDays(-40), "到期日期", Date.Today.AddDays(due - 40), "小计", 54, "完成状态", False)
        ' 李四's loan ends three months ahead, so it never counts as overdue. Its 小计 is 16 = 2 × 10
        ' × 0.8.
        AddRow("借货记录", "业主姓名", "李四", "产品编号", "B001", "产品名称", "饼干", "产品类别", "食品", "借货单价", 10, "折扣", 0.8, "借出数量", 2, "未还数量", 2, "归还数量", 0,
               "借货日期", Date.Today, "到期日期", Date.Today.AddMonths(3), "小计", 16, "完成状态", False)
        ' One 借货统计 row per owner carries that owner's totals. The return and undo tests check this
        ' row moving in step with the loan and stock rows.
        AddRow("借货统计", "业主姓名", "张三", "借出数量", 3, "未还数量", 3, "归还数量", 0, "押金", 54, "返还押金", 0, "完成状态", False)
        AddRow("借货统计", "业主姓名", "李四", "借出数量", 2, "未还数量", 2, "归还数量", 0, "押金", 16, "返还押金", 0, "完成状态", False)
    End Sub

    <Fact>
    Public Sub LendRegistersLoanOwnerAndStock()
        Ui.Run(
            Sub()
                ' A001 starts with 10 available at 20 元 and 0.9 discount. That is why 11 is
                ' rejected below and 3 × 20 × 0.9 = 54.
                AddProduct("A001")
                Login()
                Click("主界面", "Button5")
                ' The first query has no owner name and the second has no product code. Each
                ' produces one entry in Messages, in that order.
                Click("借货", "查询")
                C("借货", "TextBox2").Text = "张三"
                Click("借货", "查询")
                Assert.Equal({"请填写业主姓名,不能留空!", "请输入要查询的产品编号,不能留空!"}, Messages)
                C("借货", "TextBox1").Text = "A001"
                Click("借货", "查询")
                Assert.Equal({"A001", "毛巾A001", "日用品", "0.9 折", "20 元"}, {C("借货", "Label6").Text, C("借货", "Label4").Text, C("借货", "Label14").Text, C("借货", "折扣率").Text, C("借货", "销售").Text})
                ' Each entry is "input|expected error". Zero, empty, a leading-zero "05" and 11
                ' (more than the 10 available) must all leave Button2 disabled.
                For Each x In {"0|借出数量不能为 0 !", "|请输入借出数量!", "05|借出数量格式不正确 !", "11|可用库存不足!"}
                    C("借货", "数量").Text = x.Split("|"c)(0)
                    Assert.Equal(x.Split("|"c)(1), C("借货", "错误").Text)
                    Assert.False(C("借货", "Button2").Enabled)
                Next
                ' Lending 3 and then 2 to the same owner adds two 借货记录 rows. They fold into a
                ' single 借货统计 row, as the later row count of 1 shows. The product code is
                ' re-queried after each save before the next quantity is entered.
                For Each q In {"3", "2"}
                    C("借货", "数量").Text = q
                    Click("借货", "Button2")
                    Assert.Equal("数据增加成功!", C("借货", "成功").Text)
                    C("借货", "TextBox1").Text = "A001"
                    Click("借货", "查询")
                Next
                Dim loan = Row("借货记录", "[借出数量] = 3")
                ' The 3-unit loan keeps the queried price and discount. Its 小计 is 3 × 20 × 0.9 =
                ' 54 and its due date is three months after today.
                Assert.Equal({"张三", "A001", "日用品", 20.0, 0.9, 3, 0, 54.0}, {loan("业主姓名"), loan("产品编号"), loan("产品类别"), loan("借货单价"), loan("折扣"), loan("未还数量"), loan("归还数量"), loan("小计")})
                Assert.Equal(Date.Today.AddMonths(3), loan("到期日期"))
                Dim owner = Row("借货统计", "[业主姓名] = '张三'")
                ' The owner totals add both loans: 3 + 2 = 5 units, with deposit 54 + 36 = 90.
                Assert.Equal({5, 5, 90.0, False}, {owner("借出数量"), owner("未还数量"), owner("押金"), owner("完成状态")})
                Assert.Equal(1, Stored("借货统计").Rows.Count)
                Dim stock = Row("库存统计", "[产品编号] = 'A001'")
                ' Stock drops from 10 to 5 available and remaining. The 5 lent units and the 90
                ' deposit mirror the owner row.
                Assert.Equal({5, 5, 5, 5, 90.0}, {stock("借出数量"), stock("可用数量"), stock("剩余数量"), stock("未还数量"), stock("产品押金")})
                ' The owner name box stays locked after a loan has been registered. Only 重置
                ' re-enables it, as the next test shows.
                Assert.False(C("借货", "TextBox2").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SelectingFrozenOrEmptyProductBlocksQuantity()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddProduct("A002", frozen:=True)
                AddProduct("A003", available:=0)
                Login()
                Click("主界面", "Button5")
                C("借货", "TextBox2").Text = "张三"
                ' "匹配" with the partial code "A00" must return all three products, so the grid has
                ' three rows to pick from.
                C("借货", "ComboBox2").Text = "匹配"
                C("借货", "TextBox1").Text = "A00"
                Click("借货", "查询")
                Assert.Equal(3, Tables("库存统计").Rows.Count)
                ' Row 1 is A002, which is frozen. Selecting it shows the frozen message, sets the
                ' price to "未知" and disables the quantity box.
                Pick("借货", "Table1", 1)
                Assert.Equal({"A002", "该商品已被冻结,不能借出!", "未知"}, {C("借货", "Label6").Text, C("借货", "错误").Text, C("借货", "销售").Text})
                Assert.False(C("借货", "数量").Enabled)
                ' Row 2 is A003, which was added with zero available, so it gets the no-stock
                ' message instead.
                Pick("借货", "Table1", 2)
                Assert.Equal("该商品没有库存可用!", C("借货", "错误").Text)
                ' Going back to A001 clears the error and enables quantity again. Selection must
                ' therefore reset the state left by the previous row.
                Pick("借货", "Table1", 0)
                Assert.Equal("", C("借货", "错误").Text)
                Assert.True(C("借货", "数量").Enabled)
                ' An exact match on the product name narrows the grid to the single product named
                ' 毛巾A003.
                C("借货", "ComboBox1").Text = "产品名称"
                C("借货", "ComboBox2").Text = "精确"
                C("借货", "TextBox1").Text = "毛巾A003"
                Click("借货", "查询")
                Assert.Equal(1, Tables("库存统计").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub DeleteTotalsAndReset()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Click("主界面", "Button5")
                ' With nothing entered yet, 删除 adds no message. Only 合计 produces one, and its
                ' status line still shows zeros.
                Click("借货", "删除")
                Click("借货", "合计")
                Assert.Equal({"您尚未增加借货记录!"}, Messages)
                Assert.Equal("借出总数量: 0 ,合计: 0 元", C("借货", "成功").Text)
                C("借货", "TextBox2").Text = "张三"
                C("借货", "TextBox1").Text = "A001"
                Click("借货", "查询")
                C("借货", "数量").Text = "3"
                Click("借货", "Button2")
                ' After lending 3 × 20 × 0.9 = 54, the total reports quantity 3 and 54 元 both in a
                ' message and in the status label, each in its own format.
                Click("借货", "合计")
                Assert.Equal("借出总数量【 3 】,总金额:【 54 】元", Messages.Last())
                Assert.Equal("合计: 54 元", C("借货", "成功").Text)
                ' Deleting the loan must undo its effects everywhere: stock returns to 0 lent and
                ' 10 available, and the owner row drops to 0 lent with 0 deposit.
                Click("借货", "删除")
                Assert.Equal("删除数据成功!", C("借货", "成功").Text)
                Assert.Equal(0, Stored("借货记录").Rows.Count)
                Assert.Equal({0, 10, 10, 0}, {Row("库存统计", "").Item("借出数量"), Row("库存统计", "").Item("可用数量"), Row("库存统计", "").Item("剩余数量"), Row("库存统计", "").Item("未还数量")})
                Assert.Equal({0, 0.0}, {Row("借货统计", "").Item("借出数量"), Row("借货统计", "").Item("押金")})
                ' 重置 clears the product labels back to "未知", empties the owner name and unlocks it
                ' for a new borrower.
                Click("借货", "重置")
                Assert.Equal({"未知", "未知", ""}, {C("借货", "Label6").Text, C("借货", "折扣率").Text, C("借货", "TextBox2").Text})
                Assert.True(C("借货", "TextBox2").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReturnFormListsSearchesAndChecksQuantity()
        Ui.Run(
            Sub()
                AddLoans()
                Login()
                ' The return form opens on both AddLoans loans. The second count is one higher
                ' than the first, which matches the 总计 row that Total reads.
                Click("主界面", "Button6")
                Dim t = Tables("借货记录")
                Assert.Equal({2, 3}, {t.Rows.Count, t.Rows.Count(True)})
                Assert.Equal({5.0, 70.0}, Total())
                ' The detail labels follow the current row, 张三's A001 loan: price 20, 3
                ' outstanding, 小计 54. 下一条 and 上一条 move between the two loans.
                Assert.Equal({"20 元", "未还数量: 3", "金额小计:54 元"}, {C("还货", "单价").Text, C("还货", "数量").Text, C("还货", "小计").Text})
                Click("还货", "下一条")
                Assert.Equal("未还数量: 2", C("还货", "数量").Text)
                Click("还货", "上一条")
                Assert.Equal("未还数量: 3", C("还货", "数量").Text)
                ' Selecting the 李四\食品 tree node filters the grid to the single B001 loan.
                SelectNode("还货", "TreeView1", "李四\食品")
                Assert.Equal({1, 2}, {t.Rows.Count, t.Rows.Count(True)})
                Assert.Equal("B001", t.Current("产品编号"))
                ' The owner-plus-code search with the partial code "A0" keeps only 张三's loan, so
                ' the 总计 row shrinks to 3 units and 54 元.
                C("还货", "业主姓名").Text = "张三"
                C("还货", "编号").Text = "A0"
                Click("还货", "查询")
                Assert.Equal("A001", t.Current("产品编号"))
                Assert.Equal({3.0, 54.0}, Total())
                ' Querying with both fields empty brings back both loans.
                C("还货", "业主姓名").Text = ""
                C("还货", "编号").Text = ""
                Click("还货", "查询")
                Assert.Equal(2, t.Rows.Count)
                ' Each entry is "input|expected hint" for the current 3-unit A001 loan. 4 exceeds
                ' the 3 outstanding. 2 gives a refund of 2 × 20 × 0.9 = 36 and leaves 确定 enabled.
                For Each x In {"0|数量不能为 0 !", "|请输入归还数量!", "01|输入格式不正确!", "4|归还数量过多!", "2|应退还金额: 36 元"}
                    C("还货", "归还数量").Text = x.Split("|"c)(0)
                    Assert.Equal(x.Split("|"c)(1), C("还货", "小计提示").Text)
                Next
                Assert.True(C("还货", "确定").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReturnUpdatesLoanOwnerStockAndUndoReverses()
        Ui.Run(
            Sub()
                AddLoans()
                Login()
                Click("主界面", "Button6")
                ' Before any return, undo is refused with a message and no undo form is checked.
                Click("还货", "撤销还货")
                Assert.Equal({"您选择借货记录尚未有还过货记录!"}, Messages)
                C("还货", "归还数量").Text = "2"
                ' Returning 2 of 3 refunds 36 and leaves 1 outstanding. The loan 小计 falls from 54
                ' to 18 and the loan stays unfinished.
                Click("还货", "确定")
                Assert.Equal({"还货成功!", "退款金额:36 元"}, {C("还货", "小计提示").Text, C("还货", "小计").Text})
                Dim loan = Row("借货记录", "[业主姓名] = '张三'")
                Assert.Equal({1, 2, 18.0, False}, {loan("未还数量"), loan("归还数量"), loan("小计"), loan("完成状态")})
                Assert.Equal(Date.Today, loan("还货日期"))
                Dim owner = Row("借货统计", "[业主姓名] = '张三'")
                Assert.Equal({2, 1, 36.0}, {owner("归还数量"), owner("未还数量"), owner("返还押金")})
                Dim stock = Row("库存统计", "[产品编号] = 'A001'")
                ' Stock gets the 2 units back, so available and remaining go from 7 to 9. The
                ' deposit falls from 54 to 18.
                Assert.Equal({9, 9, 2, 1, 18.0}, {stock("剩余数量"), stock("可用数量"), stock("归还数量"), stock("未还数量"), stock("产品押金")})
                Dim back = Row("还货记录", "")
                ' The 还货记录 row links to the loan through 借货ID. It records 2 units and the 36
                ' refund for 张三.
                Assert.Equal({CInt(loan("id")), 2, 36.0, "张三"}, {back("借货ID"), back("归还数量"), back("返还押金"), back("业主姓名")})
                Assert.Equal(3, Tables("借货记录").Rows.Count(True))
                ' After the return the 总计 row reads 1 + 2 = 3 outstanding and 18 + 16 = 34 元.
                Assert.Equal({3.0, 34.0}, Total())
                C("还货", "归还数量").Text = "1"
                ' Returning the last unit brings 未还数量 to 0. Both the loan and the owner row are
                ' then marked finished.
                Click("还货", "确定")
                Assert.Equal(True, Row("借货记录", "[业主姓名] = '张三'")("完成状态"))
                Assert.Equal(True, Row("借货统计", "[业主姓名] = '张三'")("完成状态"))
                ' With two return records (2 units and 1 unit), undo opens the 撤销还货 form listing
                ' both. The one undone is the 2-unit, 36 元 return.
                Click("还货", "撤销还货")
                Assert.True(Forms("撤销还货").Opened)
                Assert.Equal(2, Tables("还货记录").Rows.Count)
                Click("撤销还货", "撤销")
                Assert.Equal("撤销该还货记录成功!", Messages.Last())
                Assert.Equal("撤销数量:2 ,金额:36 元", C("还货", "小计提示").Text)
                ' After an undo the confirm button is disabled until a new quantity is entered.
                Assert.False(C("还货", "确定").Enabled)
                Assert.Equal(1, Stored("还货记录").Rows.Count)
                loan = Row("借货记录", "[业主姓名] = '张三'")
                ' Undoing 2 units reopens the loan: 0 + 2 outstanding, 3 - 2 = 1 returned, 小计 0 +
                ' 36 = 36. The finished flags clear.
                Assert.Equal({2, 1, 36.0, False}, {loan("未还数量"), loan("归还数量"), loan("小计"), loan("完成状态")})
                owner = Row("借货统计", "[业主姓名] = '张三'")
                Assert.Equal({1, 2, 18.0, False}, {owner("归还数量"), owner("未还数量"), owner("返还押金"), owner("完成状态")})
                stock = Row("库存统计", "[产品编号] = 'A001'")
                ' Stock loses the 2 units again: 10 - 2 = 8 available and remaining, with the
                ' deposit back at 36.
                Assert.Equal({8, 8, 1, 2, 36.0}, {stock("剩余数量"), stock("可用数量"), stock("归还数量"), stock("未还数量"), stock("产品押金")})
            End Sub)
    End Sub

    <Fact>
    Public Sub ReturnAfterLendingAnotherProduct()
        Ui.Run(
            Sub()
                AddProduct("A101")
                AddProduct("B202")
                Login()
                Click("主界面", "Button5")
                C("借货", "TextBox2").Text = "张三"
                ' Both products start at 10. Lending 3 of each leaves 7 and 7, and the return form
                ' then shows both loans.
                For Each code In {"A101", "B202"}
                    C("借货", "TextBox1").Text = code
                    Click("借货", "查询")
                    C("借货", "数量").Text = "3"
                    Click("借货", "Button2")
                Next
                Click("主界面", "Button6")
                C("还货", "归还数量").Text = "1"
                Click("还货", "确定")
                Assert.Equal("还货成功!", C("还货", "小计提示").Text)
                ' The expected 8 and 7 show that the single unit returned goes to A101, the
                ' current loan, and not to B202, the product lent last.
                Assert.Equal({8, 7}, Stored("库存统计").Rows.Cast(Of Data.DataRow).Select(Function(r) r("可用数量")))
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoAReturnAfterReturningAnotherProduct()
        Ui.Run(
            Sub()
                AddLoans()
                Login()
                Click("主界面", "Button6")
                ' One unit is returned from A001 and the form moves to B001. One unit of B001 is
                ' returned and the form moves back to A001. The undo then acts on the A001 return.
                For Each move In {"下一条", "上一条"}
                    C("还货", "归还数量").Text = "1"
                    Click("还货", "确定")
                    Click("还货", move)
                Next
                Click("还货", "撤销还货")
                Click("撤销还货", "撤销")
                Assert.Equal("撤销该还货记录成功!", Messages.Last())
                ' A001 went 7 → 8 on its return and back to 7 on the undo, so the undo did not
                ' touch B001's stock.
                Assert.Equal(7, Row("库存统计", "[产品编号] = 'A001'")("可用数量"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ConvertAfterOtherJobsNarrowedTheTables()
        Ui.Run(
            Sub()
                AddLoans(due:=10)
                Login()
                ' Typing B001 on the main form and returning one unit of B001 runs other jobs
                ' first. The conversion that follows must still act on 张三's full A001 loan.
                Type("主界面", "产品编号", "B001")
                Click("主界面", "Button6")
                Click("还货", "下一条")
                C("还货", "归还数量").Text = "1"
                Click("还货", "确定")
                Click("还货", "上一条")
                Click("未还货", "转销售")
                Assert.Equal("成功将该过期借货记录转换成当天销售!", Messages.Last())
                ' Converting the overdue loan records a sale of all 3 outstanding A001 units.
                ' Stock 销售数量 becomes 3 and the owner's 归还数量 becomes 3.
                Assert.Equal({"A001", 3}, {Row("销售数据", "").Item("产品编号"), Row("销售数据", "").Item("数量")})
                Assert.Equal(3, Row("库存统计", "[产品编号] = 'A001'")("销售数量"))
                Assert.Equal(3, Row("借货统计", "[业主姓名] = '张三'")("归还数量"))
            End Sub)
    End Sub

    <Fact>
    Public Sub OverdueLoanExtendExportAndConvert()
        Ui.Run(
            Sub()
                AddLoans(due:=10)
                Login()
                ' With due 10, 张三's loan has been overdue for 30 days, so login opens 未还货 with
                ' just that loan.
                Assert.True(Forms("未还货").Opened)
                Assert.Equal(1, Tables("借货记录").Rows.Count)
                ' The first 延期 is answered Cancel and changes nothing. The second extends the due
                ' date from 30 days ago by one month.
                Answers.Enqueue(DialogResult.Cancel)
                Click("未还货", "延期")
                Click("未还货", "延期")
                Assert.Equal("成功将该借出商品延期一个月!", Messages.Last())
                Assert.Equal(Date.Today.AddDays(-30).AddMonths(1), Row("借货记录", "[业主姓名] = '张三'")("到期日期"))
                ' The old export is deleted first, so the existence check proves that this click
                ' wrote the file.
                File.Delete(Path.Combine("excel", "过期未还借货记录.xls"))
                Click("未还货", "生成报表")
                Assert.True(File.Exists(Path.Combine("excel", "过期未还借货记录.xls")))
                Click("未还货", "转销售")
                Assert.Equal("成功将该过期借货记录转换成当天销售!", Messages.Last())
                Dim sale = Row("销售数据", "")
                ' The sale is priced at the loan's discounted unit 20 × 0.9 = 18. Both due and
                ' paid amounts are 3 × 18 = 54, and the customer type marks it as converted from a
                ' loan.
                Assert.Equal({"A001", "借货转销售", 3, 54.0, 54.0, 18.0}, {sale("产品编号"), sale("客户类别"), sale("数量"), sale("应收金额"), sale("实收金额"), sale("折后单价")})
                ' Available stock drops from 7 to 4 as the 3 units count as sold.
                Assert.Equal({3, 4}, {Row("库存统计", "[产品编号] = 'A001'")("销售数量"), Row("库存统计", "[产品编号] = 'A001'")("可用数量")})
                Dim owner = Row("借货统计", "[业主姓名] = '张三'")
                ' The owner row treats the 3 units as returned: none outstanding, and the full 54
                ' deposit is counted as 返还押金.
                Assert.Equal({3, 0, 54.0}, {owner("归还数量"), owner("未还数量"), owner("返还押金")})
                Dim loan = Row("借货记录", "[业主姓名] = '张三'")
                Assert.Equal({0, 3, 0.0}, {loan("未还数量"), loan("归还数量"), loan("小计")})
                ' Once converted, a second conversion, an extension of a loan with 0 outstanding
                ' and an export with no overdue row selected are all refused. Each refusal is
                ' checked only for its presence in Messages.
                Click("未还货", "转销售")
                Click("未还货", "延期")
                Click("未还货", "生成报表")
                For Each m In {"该商品已经转换成当天销售,无需再转换!", "该商品未还数量为0,无需延期!", "您尚未选中已过期未还的借出商品记录,不能生成报表!"}
                    Assert.Contains(m, Messages)
                Next
            End Sub)
    End Sub
End Class
