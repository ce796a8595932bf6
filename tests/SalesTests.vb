Imports System.IO
Imports NPOI.HSSF.UserModel

' Jobs 5-9: the sales panel of 主界面, 销售明细 and 数据汇总, and their exports.
Public Class SalesTests
    ''' <summary>
    ''' Types a product code on the main form and then sets the quantity text. The code must be
    ''' typed first because quantity is enabled only for a valid code.
    ''' </summary>
    Private Shared Sub Sell(code As String, quantity As String)
        Type("主界面", "产品编号", code)
        C("主界面", "数量").Text = quantity
    End Sub

    <Fact>
    Public Sub SaleStoresRowAndLowersStock()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Type("主界面", "产品编号", "A001")
                ' A001's default stock of 10 appears as the sellable stock. 3 units at 20 give
                ' 60.0 for a retail customer.
                Assert.Equal("可销售库存: [ 10 ]", C("主界面", "提示").Text)
                Assert.True(C("主界面", "数量").Enabled)
                C("主界面", "数量").Text = "3"
                Assert.Equal("零售", C("主界面", "客户类型").Text)
                Assert.Equal("60.0 元", C("主界面", "总金额").Text)
                C("主界面", "收到现金").Text = "100"
                Click("主界面", "确定")
                Assert.Equal("销售数据提交成功", C("主界面", "错误提示").Text)
                Dim sale = Stored("销售数据").Rows(0)
                ' Cash of 100 against 60 due stores a 收入差异 of 100 - 60 = 40.
                Assert.Equal({"A001", 3, 60.0, 100.0, 40.0}, {sale("产品编号"), sale("数量"), sale("应收金额"), sale("实收金额"), sale("收入差异")})
                Dim stock = Stored("库存统计").Rows(0)
                ' Stock moves by the sold quantity: 3 sold, 10 - 3 = 7 remaining and available.
                Assert.Equal({3, 7, 7}, {stock("销售数量"), stock("剩余数量"), stock("可用数量")})
            End Sub)
    End Sub

    <Fact>
    Public Sub TwoRetailSalesInARowAreBothStored()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                For Each quantity In {"3", "2"}
                    Sell("A001", quantity)
                    C("主界面", "收到现金").Text = "50"
                    Click("主界面", "确定")
                Next
                ' Both retail sales store the undiscounted unit price of 20, and stock 销售数量 adds
                ' up to 3 + 2 = 5.
                Assert.Equal({"20", "20"}, Stored("销售数据").Rows.Cast(Of Data.DataRow).Select(Function(r) r("折后单价").ToString()))
                Assert.Equal(5, Stored("库存统计").Rows(0)("销售数量"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ProductCodeChecks()
        Ui.Run(
            Sub()
                AddProduct("B001", available:=0)
                AddProduct("F001", frozen:=True)
                AddProduct("P001", promoted:=True)
                Login()
                ' Each entry is "code|expected error". An unknown code, a product with zero stock,
                ' a frozen product and an empty code all keep quantity disabled.
                For Each x In {"X999|系统中不存在该产品编号,请检查!", "B001|该产品库存不足,不能销售!", "F001|该产品已被冻结,不能销售!", "|请输入产品编号!"}
                    Type("主界面", "产品编号", x.Split("|"c)(0))
                    Assert.Equal(x.Split("|"c)(1), C("主界面", "错误提示").Text)
                    Assert.False(C("主界面", "数量").Enabled)
                Next
                ' A partial code such as "P00" shows no error but still does not enable quantity.
                ' Only the full P001 does.
                Type("主界面", "产品编号", "P00")
                Assert.Equal("", C("主界面", "错误提示").Text)
                Assert.False(C("主界面", "数量").Enabled)
                Type("主界面", "产品编号", "P001")
                ' A promoted product adds a note to the stock hint and shows PictureBox22.
                Assert.Equal("可销售库存: [ 10 ]( 促销商品 )", C("主界面", "提示").Text)
                Assert.True(C("主界面", "PictureBox22").Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub QuantityAndCashChecks()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Type("主界面", "产品编号", "A001")
                ' "05" is rejected with the zero-quantity message and 11 exceeds the 10 in stock.
                ' In both cases the customer type stays disabled.
                For Each x In {"05|销售数量不能为 0 !", "11|该产品库存不足本次销售!"}
                    C("主界面", "数量").Text = x.Split("|"c)(0)
                    Assert.Equal(x.Split("|"c)(1), C("主界面", "错误提示").Text)
                    Assert.False(C("主界面", "客户类型").Enabled)
                Next
                C("主界面", "数量").Text = ""
                Assert.Equal("请输入销售数量!", C("主界面", "错误提示").Text)
                C("主界面", "数量").Text = "2"
                ' Each entry is "cash|confirm enabled" for 2 units. Zero, "05" and empty keep 确定
                ' disabled, while "0.5" and 40 enable it.
                For Each x In {"0|False", "05|False", "0.5|True", "|False", "40|True"}
                    C("主界面", "收到现金").Text = x.Split("|"c)(0)
                    Assert.Equal(CBool(x.Split("|"c)(1)), C("主界面", "确定").Enabled)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub CustomerTypePrices()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddProduct("P001", promoted:=True)
                Login()
                Sell("A001", "3")
                C("主界面", "客户类型").Text = "VIP会员"
                ' A VIP price of 18 = 20 × 0.9 gives 3 × 18 = 54 and a saving of 60 - 54 = 6.
                ' Wholesale shows the same 18 and 54 for A001.
                Assert.Equal({"18 元", "54 元", "6 元"}, {C("主界面", "折后单价").Text, C("主界面", "总金额").Text, C("主界面", "已优惠").Text})
                C("主界面", "客户类型").Text = "批发"
                Assert.Equal({"18 元", "54 元"}, {C("主界面", "折后单价").Text, C("主界面", "总金额").Text})
                Sell("P001", "3")
                C("主界面", "客户类型").Text = "批发"
                ' For the promoted P001, wholesale shows a 4.5 元 transport subsidy, a total of
                ' 49.5, and pre-fills the cash box with that total.
                Assert.Equal({"49.5 元", "4.5 元", "49.5"}, {C("主界面", "总金额").Text, C("主界面", "运输补贴").Text, C("主界面", "收到现金").Text})
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoSaleOnMainRestoresStock()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                ' Undo with no sale selected only sets an error text. After selling 4 and undoing,
                ' the sale row is gone and stock is back to 10.
                Click("主界面", "撤销")
                Assert.Equal("你尚未选择要删除/撤销的销售记录", C("主界面", "错误提示").Text)
                Sell("A001", "4")
                Click("主界面", "确定")
                Click("主界面", "撤销")
                Assert.Equal("( 撤销/删除 )销售数据成功", C("主界面", "错误提示").Text)
                Assert.Equal(0, Stored("销售数据").Rows.Count)
                Assert.Equal(10, Stored("库存统计").Rows(0)("可用数量"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoAnEarlierSaleAfterSellingAnotherProduct()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddProduct("B002")
                Login()
                Sell("A001", "3")
                Click("主界面", "确定")
                Sell("B002", "2")
                Click("主界面", "确定")
                ' Moving the grid's current cell to row 0 selects the earlier A001 sale. Only A001
                ' returns to 10 while B002 stays at 10 - 2 = 8.
                Dim grid = DirectCast(C("主界面", "Table1").BaseControl, DataGridView)
                grid.CurrentCell = grid.Rows(0).Cells(0)
                Click("主界面", "撤销")
                Assert.Equal("( 撤销/删除 )销售数据成功", C("主界面", "错误提示").Text)
                Assert.Equal({10, 8}, Stored("库存统计").Rows.Cast(Of Data.DataRow).Select(Function(r) r("可用数量")))
            End Sub)
    End Sub

    <Fact>
    Public Sub SalesDetailFromTodaysSalesUndoesASale()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                ' With no sale today, 销售 gives a message and opens nothing. After one sale, it
                ' opens 销售明细 in 销售 mode and disables the main form's button until 返回.
                Click("主界面", "销售")
                Assert.Equal({"系统找不到今天的销售记录!"}, Messages)
                Sell("A001", "2")
                Click("主界面", "确定")
                Click("主界面", "销售")
                Assert.True(Forms("销售明细").Opened)
                Assert.False(C("主界面", "销售").Enabled)
                Assert.Equal("销售", C("销售明细", "ComboBox1").Text)
                Assert.True(C("销售明细", "Table1").Visible)
                Assert.False(C("销售明细", "Table5").Visible)
                Assert.Equal(1, Tables("销售数据").Rows.Count)
                Click("销售明细", "撤销销售")
                Assert.Equal("删除该条销售数据成功!", Messages.Last())
                Assert.Equal(0, Stored("销售数据").Rows.Count)
                Assert.Equal(10, Stored("库存统计").Rows(0)("剩余数量"))
                ' A second undo finds no selected sale, because the only row was deleted.
                Click("销售明细", "撤销销售")
                Assert.Equal("您尚未选择要删除的销售数据!", Messages.Last())
                Click("销售明细", "返回")
                Assert.False(Forms("销售明细").Opened)
                Assert.True(C("主界面", "销售").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub SalesDetailQueryChecksAndTypes()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddRow("借货记录", "业主姓名", "张三", "产品编号", "A001", "借出数量", 2, "未还数量", 2, "归还数量", 0, "借货日期", Date.Today, "到期日期", Date.Today.AddMonths(3))
                Login()
                ' The 借货 button opens the detail form in 借货 mode with Table3 showing today's loan.
                ' Button1 opens it in 全部 mode with the start date on the first of the month.
                Click("主界面", "借货")
                Assert.Equal("借货", C("销售明细", "ComboBox1").Text)
                Assert.True(C("销售明细", "Table3").Visible)
                Assert.Equal(1, Tables("借货记录").Rows.Count)
                Click("销售明细", "返回")
                Click("主界面", "Button1")
                Assert.Equal("全部", C("销售明细", "ComboBox1").Text)
                Assert.Equal(New Date(Date.Today.Year, Date.Today.Month, 1), C("销售明细", "DateTimePicker1").Value)
                ' The three invalid ranges are tried in turn: no start date, a start of tomorrow
                ' after the end date, and an end of the day after tomorrow. Each adds one message
                ' in that order, and the export stays disabled.
                C("销售明细", "DateTimePicker1").Value = Nothing
                Click("销售明细", "查询")
                C("销售明细", "DateTimePicker1").Value = Date.Today.AddDays(1)
                Click("销售明细", "查询")
                C("销售明细", "DateTimePicker2").Value = Date.Today.AddDays(2)
                Click("销售明细", "查询")
                Assert.Equal({"请输入开始日期和结束日期!", "开始日期不能大于结束日期!", "开始日期或结束日期不能大于当天日期!"}, Messages)
                Assert.False(C("销售明细", "生成报表").Enabled)
                C("销售明细", "DateTimePicker1").Value = Date.Today
                C("销售明细", "DateTimePicker2").Value = Date.Today
                Click("销售明细", "查询")
                Assert.True(C("销售明细", "Table5").Visible)
                Assert.Equal(1, Tables("库存统计").Rows.Count)
                ' 入货 mode filters 入库记录 by code: A002 has no rows, while A001 has the one row
                ' created with the product.
                C("销售明细", "ComboBox1").Text = "入货"
                C("销售明细", "产品编号").Text = "A002"
                Click("销售明细", "查询")
                Assert.True(C("销售明细", "Table2").Visible)
                Assert.Equal(0, Tables("入库记录").Rows.Count)
                C("销售明细", "产品编号").Text = "A001"
                Click("销售明细", "查询")
                Assert.Equal(1, Tables("入库记录").Rows.Count)
                ' Switching to 还货 shows Table4 and hides the 入货 grid Table2.
                C("销售明细", "ComboBox1").Text = "还货"
                Click("销售明细", "查询")
                Assert.True(C("销售明细", "Table4").Visible)
                Assert.False(C("销售明细", "Table2").Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub SubtotalRowsPerGroupAndGrandTotal()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddProduct("A002")
                AddRow("库存统计", "产品编号", "C001", "产品类别", "食品", "入库数量", 5, "销售数量", 1, "可用数量", 4)
                Login()
                Click("主界面", "Button1")
                Click("销售明细", "查询")
                ' Three products in two categories gain one 小计 row per category and one 总计 row, so
                ' 3 data rows become 3 + 2 + 1 = 6.
                Click("销售明细", "小计")
                Dim t = Tables("库存统计")
                Assert.Equal(3, t.Rows.Count)
                Assert.Equal(6, t.Rows.Count(True))
                Dim grid = DirectCast(C("销售明细", "Table5").BaseControl, DataGridView)
                Dim last = grid.Rows(grid.Rows.Count - 1)
                Assert.Equal("总计:", last.Cells("id").Value)
                ' 入库数量 totals 10 + 10 + 5 = 25. Row 2 follows the two 日用品 products and is their
                ' subtotal, with 可用数量 10 + 10 = 20.
                Assert.Equal(25.0, last.Cells("入库数量").Value)
                Assert.Equal("[ 日用品 ] 小计:", grid.Rows(2).Cells("产品类别").Value)
                Assert.Equal(20.0, grid.Rows(2).Cells("可用数量").Value)
            End Sub)
    End Sub

    <Fact>
    Public Sub ExportsNeedRightAndRows()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Click("主界面", "Button1")
                C("销售明细", "ComboBox1").Text = "销售"
                Click("销售明细", "查询")
                ' The export is refused while the 销售 query has found no sales.
                Click("销售明细", "生成报表")
                Assert.Equal({"暂未查询到任何销售记录数据,不能生成报表!"}, Messages)
                C("销售明细", "ComboBox1").Text = "全部"
                ' 全部 mode disables the date and product code filters.
                Assert.False(C("销售明细", "DateTimePicker1").Enabled)
                Assert.False(C("销售明细", "产品编号").Enabled)
                Click("销售明细", "查询")
                ' The old file is deleted first, so reading it afterwards proves the export wrote
                ' it. NPOI opens it as an .xls workbook to check that row 1 carries A001 and a
                ' numeric first cell of 1.
                File.Delete(Path.Combine("excel", "库存统计.xls"))
                Click("销售明细", "生成报表")
                Using f = File.OpenRead(Path.Combine("excel", "库存统计.xls"))
                    Dim sheet = New HSSFWorkbook(f).GetSheet("库存统计")
                    Assert.Equal("A001", sheet.GetRow(1).Cells.Select(Function(cell) cell.ToString()).First(Function(v) v = "A001"))
                    Assert.Equal(1.0, sheet.GetRow(1).GetCell(0).NumericCellValue)
                End Using
                Dim admin = DataTables("账户管理").Find("[用户账号] = 'admin'")
                ' Revoking admin's 生成报表 right in the stored table makes the next export refuse
                ' with a permission message.
                admin("生成报表") = False
                DataTables("账户管理").Save()
                Click("销售明细", "生成报表")
                Assert.Equal("对不起!您没有生成报表的权限!", Messages.Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub DataSummaryOfTodayMergesTheFourTables()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddProduct("A002")
                Login()
                Sell("A001", "3")
                Click("主界面", "确定")
                ' The loan and return rows are added directly with today's date. The summary
                ' merges them with today's sale of 3 from the two 10-unit products.
                AddRow("借货记录", "业主姓名", "张三", "产品编号", "A001", "产品名称", "毛巾A001", "借出数量", 2, "小计", 36, "借货日期", Date.Today)
                AddRow("还货记录", "业主姓名", "张三", "产品编号", "A001", "产品名称", "毛巾A001", "归还数量", 1, "返还押金", 18, "还货日期", Date.Today)
                Click("主界面", "当天数据汇总")
                Assert.False(C("主界面", "当天数据汇总").Enabled)
                ' The labels read 10 + 10 = 20 stocked in, 3 sold, 2 lent and 1 returned.
                Assert.Equal({"20", "3", "2", "1"}, {C("数据汇总", "Label2").Text, C("数据汇总", "Label4").Text, C("数据汇总", "Label6").Text, C("数据汇总", "Label8").Text})
                Dim row = DataTables("数据汇总_Table1").Find("[产品编号] = 'A001'")
                ' A001 remaining is 10 - 3 - 2 + 1 = 6, and income is 60 from the sale, minus the
                ' 36 loan subtotal, plus the 18 refund.
                Assert.Equal({10, 3, 2, 1, 6, 60.0 - 36 + 18}, {row("进货_数量"), row("销售_数量"), row("借货_数量"), row("还货_数量"), row("库存_剩余数量"), row("库存_收入金额")})
                Assert.Equal(2, Tables("数据汇总_Table1").Rows.Count)
                Click("数据汇总", "Button8")
                Assert.True(File.Exists(Path.Combine("excel", "数据汇总.xls")))
                Click("数据汇总", "返回主界面")
                Assert.True(C("主界面", "当天数据汇总").Enabled)
                Click("主界面", "Button7")
                ' Filtering by the code "Z" matches no product. The counts show 0 and the export
                ' is refused for lack of summary data.
                C("数据汇总", "产品编号").Text = "Z"
                Click("数据汇总", "Button2")
                Assert.Equal("0", C("数据汇总", "Label2").Text)
                Assert.Equal(0, Tables("数据汇总_Table1").Rows.Count)
                Click("数据汇总", "Button8")
                Assert.Equal("尚不存在汇总数据,不能生成报表!", Messages.Last())
            End Sub)
    End Sub
End Class
