Imports System.Drawing

' Jobs 10-16 and 22: 货品入库, 商品管理 and 库存查询.
Public Class StockTests
    ''' <summary>
    ''' The form reports validation failures and results in the 信息提示 label, not in message boxes.
    ''' </summary>
    Private Shared Function Info() As String
        Return C("货品入库", "信息提示").Text
    End Function

    ''' <summary>
    ''' Reads the table's saved XML file, so asserts check what was written to disk; returns Nothing
    ''' when no row has the code.
    ''' </summary>
    Private Shared Function StoredRow(table As String, code As String) As System.Data.DataRow
        Return Stored(table).Select("[产品编号] = '" & code & "'").FirstOrDefault()
    End Function

    <Fact>
    Public Sub LoadAndCategoryNode()
        Ui.Run(
            Sub()
                Login()
                Click("主界面", "Button4")
                ' The expiry picker starts three years ahead of today.
                Assert.Equal(Date.Today.AddYears(3), C("货品入库", "DateTimePicker1").Value)
                ' The fresh data holds only the 日用品 category.
                Assert.Equal("日用品", C("货品入库", "ComboBox1").ComboList)
                SelectNode("货品入库", "TreeView1", "日用品")
                Assert.Equal("日用品", C("货品入库", "ComboBox1").Text)
                ' Selecting a category node fills the combo and shows that category's discount.
                Assert.Equal("该类别产品: 90 折", Info())
            End Sub)
    End Sub

    <Fact>
    Public Sub StockInNewProductChecksEachFieldThenStores()
        Ui.Run(
            Sub()
                Login()
                Click("主界面", "Button4")
                Click("货品入库", "Button1")
                Assert.Equal("请输入产品编号,不能为空!", Info())
                ' Type leaves the box, so the code lookup runs. For an unknown code, source and RP
                ' class read 未知, weight defaults to 10, and the existing-product icon stays
                ' hidden.
                Type("货品入库", "TextBox1", "N001")
                Assert.Equal({"未知", "10", "未知"}, {C("货品入库", "TextBox3").Text, C("货品入库", "TextBox4").Text, C("货品入库", "TextBox5").Text})
                Assert.False(C("货品入库", "PictureBox3").Visible)
                ' Each step empties one field, expects its message, then refills it. The form
                ' reports the first empty field, so the order matters: every earlier field must
                ' already be filled.
                Dim steps = {"TextBox2|请输入产品名称,不能为空!|浴巾", "TextBox3|请输入产品来源,不能为空!|本地", "TextBox4|请输入产品净重量(克),不能为空!|250",
                             "TextBox5|请输入产品RP类别,不能为空!|否", "TextBox6|请输入零售单价,不能为空!|25", "数量|请输入入库数量,不能为空!|8"}
                For Each s In steps
                    Dim p = s.Split("|"c)
                    C("货品入库", p(0)).Text = ""
                    Click("货品入库", "Button1")
                    Assert.Equal(p(1), Info())
                    C("货品入库", p(0)).Text = p(2)
                Next
                ' Choosing the promotion option requires a promotion price. RadioButton2 switches
                ' back so the check passes.
                C("货品入库", "RadioButton1").Checked = True
                Click("货品入库", "Button1")
                Assert.Equal("请输入促销单价,不能为空!", Info())
                C("货品入库", "RadioButton2").Checked = True
                C("货品入库", "DateTimePicker1").Value = Nothing
                Click("货品入库", "Button1")
                Assert.Equal("请选择有效日期,不能为空!", Info())
                ' Today is rejected, because the date must be later than the current day.
                C("货品入库", "DateTimePicker1").Value = Date.Today
                Click("货品入库", "Button1")
                Assert.Equal("有效日期必须大于当天日期!!", Info())
                C("货品入库", "DateTimePicker1").Value = Date.Today.AddYears(1)
                Click("货品入库", "Button1")
                Assert.Equal("产品入库成功!", Info())
                Dim inRow = StoredRow("入库记录", "N001")
                ' 总金额 is 8 × the retail price 25 = 200.
                Assert.Equal({"浴巾", "admin", 8, 200.0, 250.0, "本地"}, {inRow("产品名称"), inRow("经手人"), inRow("入库数量"), inRow("总金额"), inRow("净重"), inRow("来源")})
                Dim stock = StoredRow("库存统计", "N001")
                ' A new product starts with 入库, 可用 and 剩余 all equal to the stocked 8, and nothing
                ' sold or lent.
                Assert.Equal({8, 8, 8, 0, 0}, {stock("入库数量"), stock("可用数量"), stock("剩余数量"), stock("销售数量"), stock("借出数量")})
                Assert.Equal(Date.Today.AddYears(1), stock("有效期至"))
            End Sub)
    End Sub

    <Fact>
    Public Sub StockInAddsToExistingProduct()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Click("主界面", "Button4")
                Type("货品入库", "TextBox1", "A001")
                ' A known code shows the existing-product icon and loads its stored name.
                Assert.True(C("货品入库", "PictureBox3").Visible)
                Assert.Equal("毛巾A001", C("货品入库", "TextBox2").Text)
                C("货品入库", "数量").Text = "5"
                Click("货品入库", "Button1")
                Assert.Equal("产品入库成功!", Info())
                ' The 5 are added to the 10 from AddProduct, giving 15. 总金额 is 15 × 20 = 300.
                Assert.Equal({15, 300.0}, {StoredRow("入库记录", "A001")("入库数量"), StoredRow("入库记录", "A001")("总金额")})
                Assert.Equal({15, 15, 15}, {StoredRow("库存统计", "A001")("入库数量"), StoredRow("库存统计", "A001")("可用数量"), StoredRow("库存统计", "A001")("剩余数量")})
            End Sub)
    End Sub

    ''' <summary>
    ''' Loads a stored product by code into the form, which the modify, promotion, freeze and delete
    ''' buttons then work on.
    ''' </summary>
    Private Shared Sub Query(code As String)
        C("货品入库", "产品编号").Text = code
        Click("货品入库", "查询")
    End Sub

    <Fact>
    Public Sub ModifyStoresEditedFields()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddRow("产品类别", "类别名称", "食品", "折扣", 0.8)
                Login()
                Click("主界面", "Button4")
                Query("A001")
                Click("货品入库", "修改")
                ' Edit mode shows the save button Button9 and locks the code.
                Assert.True(C("货品入库", "Button9").Visible)
                Assert.False(C("货品入库", "TextBox1").Enabled)
                C("货品入库", "TextBox2").Text = "大毛巾"
                C("货品入库", "TextBox3").Text = "外地"
                C("货品入库", "TextBox4").Text = "300"
                C("货品入库", "TextBox5").Text = "是"
                C("货品入库", "TextBox6").Text = "30"
                C("货品入库", "ComboBox1").Text = "食品"
                C("货品入库", "DateTimePicker1").Value = Date.Today.AddYears(2)
                Click("货品入库", "Button9")
                Assert.Equal("修改入库信息成功!", Info())
                Dim inRow = StoredRow("入库记录", "A001")
                ' Both 销售单价 and 入库单价 take the new 30, and 总金额 becomes 10 in stock × 30 = 300.
                Assert.Equal({"大毛巾", "外地", 300.0, "是", 30.0, 30.0, "食品", 300.0}, {inRow("产品名称"), inRow("来源"), inRow("净重"), inRow("RP使用"), inRow("销售单价"), inRow("入库单价"), inRow("产品类别"), inRow("总金额")})
                Assert.Equal(Date.Today.AddYears(2), inRow("到期日期"))
                Dim stock = StoredRow("库存统计", "A001")
                Assert.Equal({"大毛巾", 30.0, 30.0, "食品"}, {stock("产品名称"), stock("销售单价"), stock("零售单价"), stock("产品类别")})
                Assert.Equal(Date.Today.AddYears(2), stock("有效期至"))
            End Sub)
    End Sub

    <Fact>
    Public Sub PromotionAddThenRemove()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Click("主界面", "Button4")
                Query("A001")
                ' On a product that is not promoted, 促销 switches the form to promotion-price entry
                ' with the other inputs disabled.
                Click("货品入库", "促销")
                Assert.Equal("请在上面填写该产品的促销价格!", Info())
                Assert.False(C("货品入库", "TextBox2").Enabled)
                Assert.True(C("货品入库", "TextBox7").Enabled)
                Assert.False(C("货品入库", "Panel1").Enabled)
                C("货品入库", "TextBox7").Text = "12"
                ' This edit to the disabled name must not be saved; the stored name stays
                ' "毛巾A001".
                C("货品入库", "TextBox2").Text = "不应保存"
                Click("货品入库", "Button9")
                Assert.Equal({True, 12.0, "毛巾A001"}, {StoredRow("入库记录", "A001")("促销"), StoredRow("入库记录", "A001")("促销单价"), StoredRow("入库记录", "A001")("产品名称")})
                Assert.Equal({True, 12.0}, {StoredRow("库存统计", "A001")("促销"), StoredRow("库存统计", "A001")("促销单价")})
                Query("A001")
                ' On a product that is already promoted, 促销 reverts it. 促销 becomes False and the
                ' 促销单价 stored in 入库记录 is emptied.
                Click("货品入库", "促销")
                Assert.Equal("撤销促销 成功!", Info())
                Assert.Equal({False, DBNull.Value}, {StoredRow("入库记录", "A001")("促销"), StoredRow("入库记录", "A001")("促销单价")})
                Assert.Equal(False, StoredRow("库存统计", "A001")("促销"))
            End Sub)
    End Sub

    <Fact>
    Public Sub QueryFreezeDeleteAndClear()
        Ui.Run(
            Sub()
                AddProduct("A001")
                AddProduct("S001")
                ' A sale on S001 is what later blocks its deletion.
                DataTables("库存统计").Find("[产品编号] = 'S001'")("销售数量") = 1
                DataTables("库存统计").Save()
                Login()
                Click("主界面", "Button4")
                Query("")
                Assert.Equal("请输入要查询的产品编码,不能留空!", Info())
                Query("X999")
                Assert.Equal("数据库中不存在该编码的商品,请查证后再查!", Info())
                ' A failed query leaves the edit panel disabled.
                Assert.False(C("货品入库", "Panel1").Enabled)
                Query("A001")
                Assert.True(C("货品入库", "Panel1").Enabled)
                ' 冻结 toggles the frozen state in both tables, and a frozen product cannot be
                ' deleted.
                Click("货品入库", "冻结")
                Assert.Equal("产品 冻结下架 成功,已禁止使用!", Info())
                Assert.Equal({True, True}, {StoredRow("入库记录", "A001")("冻结下架"), StoredRow("库存统计", "A001")("冻结下架")})
                Click("货品入库", "删除")
                Assert.Equal("该产品已被冻结,系统禁止删除,请先解除冻结!", Info())
                Click("货品入库", "冻结")
                Assert.Equal("产品 解除冻结 成功,可以正常使用!", Info())
                Assert.Equal(False, StoredRow("库存统计", "A001")("冻结下架"))
                Click("货品入库", "删除")
                ' Deletion removes the product from both 入库记录 and 库存统计.
                Assert.Equal("删除产品入库信息成功!", Info())
                Assert.False(C("货品入库", "Panel1").Enabled)
                Assert.Null(StoredRow("入库记录", "A001"))
                Assert.Null(StoredRow("库存统计", "A001"))
                Query("S001")
                Click("货品入库", "删除")
                Assert.Equal("该产品存在[销售记录或借货记录],系统禁止删除!", Info())
                Assert.NotNull(StoredRow("库存统计", "S001"))
                Click("货品入库", "修改")
                ' 清空 empties the inputs and the message and returns from edit mode to new-entry
                ' mode.
                Click("货品入库", "清空")
                Assert.Equal({"", "", ""}, {C("货品入库", "TextBox1").Text, C("货品入库", "TextBox2").Text, Info()})
                Assert.True(C("货品入库", "Button1").Visible)
                Assert.False(C("货品入库", "Button9").Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub KeyFiltersAndHintIcons()
        Ui.Run(
            Sub()
                Login()
                Click("主界面", "Button4")
                Assert.False(Key("货品入库", "TextBox1", "-"c))
                ' The handler swallows the key and puts the upper-case letter into the box itself.
                Assert.False(Key("货品入库", "TextBox1", "a"c))
                Assert.Equal("A", C("货品入库", "TextBox1").Text)
                ' Weight accepts a decimal point, while 数量 accepts digits only.
                Assert.True(Key("货品入库", "TextBox4", "."c))
                Assert.False(Key("货品入库", "TextBox4", "x"c))
                Assert.False(Key("货品入库", "数量", "."c))
                Assert.True(Key("货品入库", "数量", "7"c))
                Forms("货品入库").BaseForm.ActiveControl = C("货品入库", "TextBox2").BaseControl
                Dim shown As Image = C("货品入库", "PictureBox6").Image
                Assert.NotNull(shown)
                ' PictureBox16 is given an image so that clearing it can be seen once the name is
                ' filled.
                C("货品入库", "PictureBox16").Image = shown
                C("货品入库", "信息提示").Text = "x"
                C("货品入库", "TextBox2").Text = "毛巾"
                Assert.Null(C("货品入库", "PictureBox16").Image)
                Assert.Equal("", Info())
                Forms("货品入库").BaseForm.ActiveControl = C("货品入库", "TextBox6").BaseControl
                ' Focusing the price box puts a different hint image into PictureBox6.
                Assert.NotSame(shown, C("货品入库", "PictureBox6").Image)
                Assert.NotNull(C("货品入库", "PictureBox6").Image)
            End Sub)
    End Sub

    <Fact>
    Public Sub CategoriesAddModifyDelete()
        Ui.Run(
            Sub()
                AddProduct("A001")
                Login()
                Click("主界面", "Button10")
                ' With no category selected, 修改 and 删除 do nothing and show no message.
                Click("商品管理", "修改")
                Click("商品管理", "删除")
                Assert.Empty(Messages)
                SelectNode("商品管理", "TreeView1", "日用品")
                Assert.Equal({"日用品", "90 折"}, {C("商品管理", "类别信息").Text, C("商品管理", "折扣信息").Text})
                Assert.Equal(2, Tables("库存统计").Rows.Count(True))
                ' The checks run in order: empty name, empty discount, a discount outside 0 to 1
                ' (1 fails), a duplicate name, then success.
                For Each s In {"||请输入类别名称,不能留空!", "食品||请输入类别折扣,不能留空!", "食品|1|类别折扣必须大于 0 小于 1 ", "日用品|0.5|系统中已存在[ 日用品 ]的类别名称,不能重复!", "食品|0.8|添加成功!"}
                    Dim p = s.Split("|"c)
                    C("商品管理", "产品类别").Text = p(0)
                    C("商品管理", "折扣").Text = p(1)
                    Click("商品管理", "增加")
                    Assert.Equal(p(2), Messages.Last())
                Next
                Assert.Equal(0.8, Stored("产品类别").Select("[类别名称] = '食品'")(0)("折扣"))
                Assert.Equal(2, DirectCast(C("商品管理", "TreeView1").BaseControl, TreeView).Nodes.Count)
                SelectNode("商品管理", "TreeView1", "日用品")
                ' 日用品, which A001 uses, keeps its name locked. 食品 holds no stock and can be
                ' renamed.
                Click("商品管理", "修改")
                Assert.False(C("商品管理", "产品类别").Enabled)
                SelectNode("商品管理", "TreeView1", "食品")
                Click("商品管理", "修改")
                Assert.True(C("商品管理", "产品类别").Enabled)
                Assert.Equal("0.8", C("商品管理", "折扣").Text)
                C("商品管理", "产品类别").Text = "零食"
                C("商品管理", "折扣").Text = "0.7"
                Click("商品管理", "修改信息")
                Assert.Equal("修改产品类别信息成功!", Messages.Last())
                Assert.Equal(0.7, Stored("产品类别").Select("[类别名称] = '零食'")(0)("折扣"))
                SelectNode("商品管理", "TreeView1", "日用品")
                Click("商品管理", "删除")
                ' A category that still has stock rows cannot be deleted.
                Assert.Equal("该[ 日用品 ]类别存在着库存数据,系统不允许删除该类别!", Messages.Last())
                SelectNode("商品管理", "TreeView1", "零食")
                Click("商品管理", "删除")
                Assert.Equal("删除成功!", Messages.Last())
                Assert.Equal(1, Stored("产品类别").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ProductQueriesShowTheRowAfterACategoryWasPicked()
        Ui.Run(
            Sub()
                AddRow("产品类别", "类别名称", "饮料", "折扣", 0.8)
                AddProduct("A001")
                Login()
                Click("主界面", "Button10")
                ' Each query below runs right after picking 饮料, which holds no products. Each must
                ' still find exactly A001's one row in 库存统计.
                Dim pickDrinks = Sub()
                                     SelectNode("商品管理", "TreeView1", "日用品")
                                     SelectNode("商品管理", "TreeView1", "饮料")
                                 End Sub
                pickDrinks()
                Click("主界面", "Button2")
                C("库存查询", "编号").Text = "A001"
                Click("库存查询", "查询")
                Assert.Equal(1, Tables("库存统计").Rows.Count)
                pickDrinks()
                C("库存查询", "ComboBox1").Text = "产品名称"
                C("库存查询", "编号").Text = "毛巾A001"
                Click("库存查询", "查询")
                Assert.Equal(1, Tables("库存统计").Rows.Count)
                pickDrinks()
                Click("主界面", "Button4")
                Query("A001")
                Assert.Equal(1, Tables("库存统计").Rows.Count)
                pickDrinks()
                Click("主界面", "Button5")
                ' 借货 gets a borrower name before the product query.
                C("借货", "TextBox2").Text = "张三"
                C("借货", "TextBox1").Text = "A001"
                Click("借货", "查询")
                Assert.Equal(1, Tables("库存统计").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub StockQueryByCodeAndName()
        Ui.Run(
            Sub()
                AddProduct("A001", available:=7)
                Login()
                Click("主界面", "Button2")
                Click("库存查询", "查询")
                C("库存查询", "编号").Text = "X9"
                Click("库存查询", "查询")
                C("库存查询", "ComboBox1").Text = "产品名称"
                Click("库存查询", "查询")
                ' The messages come in order: empty code, an unknown code, then the same unknown
                ' text looked up as a name once ComboBox1 switches to name search.
                Assert.Equal({"请输入产品编号,不能留空!", "暂未查询到该产品编号所对应的产品,请检查是否输错!", "系统中没有对应的产品名称,请检查是否输错!"}, Messages)
                C("库存查询", "编号").Text = "毛巾A001"
                Click("库存查询", "查询")
                ' 库存 shows the 7 available set by AddProduct.
                Assert.Equal({"A001", "毛巾A001", "日用品", "7"}, {C("库存查询", "产品编号").Text, C("库存查询", "产品名称").Text, C("库存查询", "产品类别").Text, C("库存查询", "库存").Text})
                Click("库存查询", "关闭")
                Assert.False(Forms("库存查询").Opened)
            End Sub)
    End Sub
End Class
