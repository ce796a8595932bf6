' Event handlers for a Foxtable form set: a product stock lookup, a lending registration that
' writes to three tables, an account-permission loader, and small focus and keypress handlers that
' update hint pictures and text. The handlers share state only through the global DataTables 库存统计,
' 借货记录, 借货统计 and 账户管理 and through controls looked up by name, so those names must match the form
' designer. The lookup loads a filtered 库存统计 row, which the lending handler later finds by product
' code before saving all tables in one call. Option Compare Text makes every string = and <> below
' case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    '=================控件事件代码开始===================

    Public Sub Click_b89b208d(ByVal e As ControlEventArgs) '查询




        ' ComboBox1 chooses the column to search, and 编号 holds the text. The four branches cover
        ' each column with empty or non-empty text; any other ComboBox1 value falls through and
        ' does nothing.
        Dim searchText As String = e.Form.Controls("编号").value
        Dim searchField As String = e.Form.Controls("ComboBox1").value
        If searchField = "产品编号" AndAlso searchText = "" Then
            ' Empty input resets all four result labels to 未知 before the warning, so results from
            ' an earlier search are not left on screen.
            e.Form.Controls("产品编号").Text = "未知"
            e.Form.Controls("产品名称").Text = "未知"
            e.Form.Controls("产品类别").Text = "未知"
            e.Form.Controls("库存").Text = "未知"
            MessageBox.Show("请输入产品编号,不能留空!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf searchField = "产品名称" AndAlso searchText = "" Then
            e.Form.Controls("产品编号").Text = "未知"
            e.Form.Controls("产品名称").Text = "未知"
            e.Form.Controls("产品类别").Text = "未知"
            e.Form.Controls("库存").Text = "未知"
            MessageBox.Show("请输入产品名称,不能留空!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf searchField = "产品编号" AndAlso searchText <> "" Then
            '首先载入数据表
            GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(searchText, "'", "''") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)
            ' Clearing the view filter lets the freshly loaded row show in the table view.
            GlobalProperties.Tables("库存统计").Filter = ""
            ' Find rechecks the loaded rows and takes the first match (index 0, no sort). Nothing
            ' means no product has that code.
            Dim dr As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(searchText, "'", "''") & "' ", "", 0)
            If dr Is Nothing Then
                MessageBox.Show("暂未查询到该产品编号所对应的产品,请检查是否输错!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            e.Form.Controls("产品编号").Text = dr("产品编号")
            e.Form.Controls("产品名称").Text = dr("产品名称")
            e.Form.Controls("产品类别").Text = dr("产品类别")
            ' The 库存 label shows 可用数量, the available count, not 剩余数量.
            e.Form.Controls("库存").Text = dr("可用数量")
        ElseIf searchField = "产品名称" AndAlso searchText <> "" Then
            '首先载入数据表
            GlobalProperties.DataTables("库存统计").LoadFilter = " [产品名称] = '" & Replace(searchText, "'", "''") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)
            GlobalProperties.Tables("库存统计").Filter = ""
            Dim ddr As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品名称] = '" & Replace(searchText, "'", "''") & "' ", "", 0)
            If ddr Is Nothing Then
                MessageBox.Show("系统中没有对应的产品名称,请检查是否输错!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            e.Form.Controls("产品编号").Text = ddr("产品编号")
            e.Form.Controls("产品名称").Text = ddr("产品名称")
            e.Form.Controls("产品类别").Text = ddr("产品类别")
            e.Form.Controls("库存").Text = ddr("可用数量")
        End If
    End Sub

    Public Sub Click_b8dcdea1(ByVal e As ControlEventArgs) '借货记录中心登记按钮




        Dim quantity As String = e.Form.Controls("数量").Value
        Dim unitPrice As String = e.Form.Controls("销售").Text
        ' Trim with a character list strips any of those characters from both ends, e.g. " 35元"
        ' becomes "35".
        unitPrice = unitPrice.Trim(" ", "元")
        Dim owner As String = e.Form.Controls("TextBox2").Text
        Dim productCode As String = e.Form.Controls("Label6").Text


        Dim subtotal As String = e.Form.Controls("成功").Text
        ' The subtotal is read back from a label, e.g. "小计: 120元" becomes "120". Characters inside
        ' the number are untouched.
        subtotal = subtotal.Trim("小", "计", ":", " ", "元")
        '获取属性放到变量中
        Dim discount As String = e.Form.Controls("折扣率").Text
        discount = discount.Trim(" ", "折")
        ' Only the quantity is checked for emptiness; the other values are written exactly as
        ' read.
        If quantity = "" Then
            MessageBox.Show("请输入借出数量!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Owner entry is disabled once a registration gets past the quantity check.
        e.Form.Controls("TextBox2").Enabled = False

        '获取生效日期和到期日期
        Dim startDate As Date = Date.Today()
        ' The due date is three months after today, while 借货日期 comes from the picker. AddMonths
        ' clamps to month end, so a start on the 31st lands on the 30th when the target month is
        ' short.
        Dim dueDate As Date = startDate.AddMonths(3)

        '新增一行
        Dim dr As DataRow = GlobalProperties.DataTables("借货记录").AddNew(1)
        '赋值
        dr("业主姓名") = e.Form.Controls("TextBox2").Value
        dr("产品编号") = e.Form.Controls("Label6").Text
        dr("产品名称") = e.Form.Controls("Label4").Text
        dr("产品类别") = e.Form.Controls("Label14").Text
        dr("借货单价") = unitPrice
        dr("折扣") = discount
        dr("借出数量") = quantity
        ' A new record starts with everything outstanding: 未还数量 equals 借出数量, and 归还数量 is 0.
        dr("未还数量") = quantity
        dr("归还数量") = 0
        dr("借货日期") = e.Form.Controls("DateTimePicker1").Value
        dr("到期日期") = dueDate
        dr("小计") = subtotal

        ' Each owner has one summary row, which is accumulated if found and created otherwise.
        GlobalProperties.DataTables("借货统计").LoadFilter = " [业主姓名] = '" & Replace(owner, "'", "''") & "'"
        GlobalProperties.DataTables("借货统计").Load(True)
        Dim ownerRow As DataRow = GlobalProperties.DataTables("借货统计").Find("[业主姓名] = '" & Replace(owner, "'", "''") & "' ", "", 0)

        If Not ownerRow Is Nothing Then '查找到了
            ' Val turns stored values and the input strings into numbers, e.g. a stored 5 plus "3"
            ' gives 8.
            ownerRow("借出数量") = Val(ownerRow("借出数量")) + Val(quantity)
            ownerRow("未还数量") = Val(ownerRow("未还数量")) + Val(quantity)
            ownerRow("押金") = Val(ownerRow("押金")) + Val(subtotal)
            ' Any new lending marks the owner's summary as not finished.
            ownerRow("完成状态") = False
        Else '没有查找到
            Dim newOwnerRow As DataRow = GlobalProperties.DataTables("借货统计").AddNew(1)
            newOwnerRow("业主姓名") = owner
            newOwnerRow("借货日期") = e.Form.Controls("DateTimePicker1").Value
            newOwnerRow("借出数量") = quantity
            newOwnerRow("未还数量") = quantity
            newOwnerRow("押金") = subtotal
            newOwnerRow("归还数量") = 0
            newOwnerRow("返还押金") = 0
        End If
        ' Find searches only rows already in memory and no load is done here, so the product's
        ' 库存统计 row must already be loaded.
        Dim stockRow As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(productCode, "'", "''") & "' ", "", 0)
        stockRow("借出数量") = Val(stockRow("借出数量")) + Val(quantity)
        ' Available and remaining counts drop by the quantity, while lent and outstanding counts
        ' rise by it, e.g. 可用数量 10 with quantity 3 becomes 7.
        stockRow("可用数量") = Val(stockRow("可用数量")) - Val(quantity)
        stockRow("剩余数量") = Val(stockRow("剩余数量")) - Val(quantity)
        stockRow("未还数量") = Val(stockRow("未还数量")) + Val(quantity)
        stockRow("产品押金") = Val(stockRow("产品押金")) + Val(subtotal)
        ' One Save commits the changes to 借货记录, 借货统计 and 库存统计 together.
        GlobalProperties.DataTables.Save()
        e.Form.Controls("数量").Value = ""
        e.Form.Controls("数量").Enabled = False
        ' The label that supplied the subtotal now shows the success message instead.
        e.Form.Controls("成功").Text = "数据增加成功!"
        e.Form.Controls("错误").Text = ""
    End Sub

    Public Sub Click_bad92544(ByVal e As ControlEventArgs)


        Dim p13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13") '提示图片
        ' Zero rows means there is no account to edit. Otherwise the table's Current row supplies
        ' every value below.
        If GlobalProperties.Tables("账户管理").Rows.Count = 0 Then
            p13.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请先选择要修改权限的用户!"
            e.Form.Controls("成功").Text = ""
            Exit Sub
        Else
            e.Form.Controls("登录账号").Value = GlobalProperties.Tables("账户管理").Current("用户账号")
            e.Form.Controls("用户名称").Value = GlobalProperties.Tables("账户管理").Current("用户姓名")
            ' Passwords are blanked and all four identity fields are disabled, so this view edits
            ' permissions only.
            e.Form.Controls("登录密码").Value = ""
            e.Form.Controls("重复密码").Value = ""
            e.Form.Controls("登录账号").Enabled = False
            e.Form.Controls("用户名称").Enabled = False
            e.Form.Controls("登录密码").Enabled = False
            e.Form.Controls("重复密码").Enabled = False
            e.Form.Controls("产品销售").Checked = GlobalProperties.Tables("账户管理").Current("产品销售")
            e.Form.Controls("库存查询").Checked = GlobalProperties.Tables("账户管理").Current("库存查询")
            e.Form.Controls("库存统计").Checked = GlobalProperties.Tables("账户管理").Current("库存统计")
            e.Form.Controls("商品入库").Checked = GlobalProperties.Tables("账户管理").Current("商品入库")
            e.Form.Controls("借货登记").Checked = GlobalProperties.Tables("账户管理").Current("借货登记")
            e.Form.Controls("业主还货").Checked = GlobalProperties.Tables("账户管理").Current("业主还货")
            e.Form.Controls("借货管理").Checked = GlobalProperties.Tables("账户管理").Current("借货管理")
            e.Form.Controls("商品管理").Checked = GlobalProperties.Tables("账户管理").Current("商品管理")
            e.Form.Controls("系统设置").Checked = GlobalProperties.Tables("账户管理").Current("系统设置")
            e.Form.Controls("生成报表").Checked = GlobalProperties.Tables("账户管理").Current("生成报表")
            ' The buttons are swapped so that submitting goes through 修改 rather than 增加.
            e.Form.Controls("增加").Visible = False
            e.Form.Controls("修改").Visible = True
        End If
    End Sub

    Public Sub Enter_bd5ea363(ByVal e As ControlEventArgs) '用户账号获得焦点


        ' Focusing the account box resets the hint picture and both message labels.
        Dim p13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        p13.Image = GlobalProperties.GetImage("")
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""
    End Sub

    Public Sub KeyPress_bd5ea363(ByVal e As ControlKeyPressEventArgs) '用户账号输入时不允许输入汉字


        ' Digits, lowercase letters and control keys such as Backspace pass. Everything else,
        ' including uppercase letters and Chinese characters, is cancelled.
        If Char.IsNumber(e.KeyChar) OrElse Char.IsLower(e.KeyChar) Then

        ElseIf Char.IsControl(e.KeyChar) Then

        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub TextChanged_bf3e1b6a(ByVal e As ControlEventArgs) '输入时隐藏提示图片


        ' Typing clears the 信息提示 message along with its picture.
        Dim p16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        p16.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    Public Sub Enter_bf3e1b6a(ByVal e As ControlEventArgs) '聚焦时提示框显示


        Dim p6 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox6")
        ' Enter and Leave swap PictureBox6 between two icons to show focus.
        p6.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_bf3e1b6a(ByVal e As ControlEventArgs) '失去焦点时提示框隐藏


        Dim p6 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox6")
        p6.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub
    '=================控件事件代码结束===================

End Module
