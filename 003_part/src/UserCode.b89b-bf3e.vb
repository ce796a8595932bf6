Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    '=================控件事件代码开始===================

    Public Sub Click_b89b208d(ByVal e As ControlEventArgs) '查询




        Dim eMeno As String = e.Form.Controls("编号").value
        Dim xx As String = e.Form.Controls("ComboBox1").value
        ' An empty search box resets every product field to "未知" before warning, so old results
        ' are not shown.
        If xx = "产品编号" AndAlso eMeno = "" Then
            e.Form.Controls("产品编号").Text = "未知"
            e.Form.Controls("产品名称").Text = "未知"
            e.Form.Controls("产品类别").Text = "未知"
            e.Form.Controls("库存").Text = "未知"
            MessageBox.Show("请输入产品编号,不能留空!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf xx = "产品名称" AndAlso eMeno = "" Then
            e.Form.Controls("产品编号").Text = "未知"
            e.Form.Controls("产品名称").Text = "未知"
            e.Form.Controls("产品类别").Text = "未知"
            e.Form.Controls("库存").Text = "未知"
            MessageBox.Show("请输入产品名称,不能留空!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf xx = "产品编号" AndAlso eMeno <> "" Then
            '首先载入数据表
            GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(eMeno, "'", "''") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)
            GlobalProperties.Tables("库存统计").Filter = ""
            Dim dr As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(eMeno, "'", "''") & "' ", "", 0)
            ' No matching row leaves the product fields showing their earlier values.
            If dr Is Nothing Then
                MessageBox.Show("暂未查询到该产品编号所对应的产品,请检查是否输错!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            e.Form.Controls("产品编号").Text = dr("产品编号")
            e.Form.Controls("产品名称").Text = dr("产品名称")
            e.Form.Controls("产品类别").Text = dr("产品类别")
            e.Form.Controls("库存").Text = dr("可用数量")
        ElseIf xx = "产品名称" AndAlso eMeno <> "" Then
            '首先载入数据表
            GlobalProperties.DataTables("库存统计").LoadFilter = " [产品名称] = '" & Replace(eMeno, "'", "''") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)
            GlobalProperties.Tables("库存统计").Filter = ""
            Dim ddr As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品名称] = '" & Replace(eMeno, "'", "''") & "' ", "", 0)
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




        Dim eNo As String = e.Form.Controls("数量").Value
        Dim eRewriteno As String = e.Form.Controls("销售").Text
        eRewriteno = eRewriteno.Trim(" ", "元")
        Dim eDiscount As String = e.Form.Controls("TextBox2").Text
        Dim eNonotaxed As String = e.Form.Controls("Label6").Text


        Dim eTod As String = e.Form.Controls("成功").Text
        ' Trim strips any of these characters from both ends in any order, so "小计: 120 元" becomes
        ' "120".
        eTod = eTod.Trim("小", "计", ":", " ", "元")
        '获取属性放到变量中
        Dim eDiscount1 As String = e.Form.Controls("折扣率").Text
        ' This turns text such as "9 折" into "9", which is stored as the discount.
        eDiscount1 = eDiscount1.Trim(" ", "折")
        ' With an empty quantity the handler stops before any row is added, so nothing is saved.
        If eNo = "" Then
            MessageBox.Show("请输入借出数量!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        e.Form.Controls("TextBox2").Enabled = False

        '获取生效日期和到期日期
        Dim eNow As Date = Date.Today()
        ' The due date counts three months from today, not from the lending date picked in
        ' DateTimePicker1. AddMonths clamps to the month's end, so a start on the 30th can give
        ' the 28th or 29th when the due month is February.
        Dim eEnd As Date = eNow.AddMonths(3)

        '新增一行
        Dim dr As DataRow = GlobalProperties.DataTables("借货记录").AddNew(1)
        '赋值
        dr("业主姓名") = e.Form.Controls("TextBox2").Value
        dr("产品编号") = e.Form.Controls("Label6").Text
        dr("产品名称") = e.Form.Controls("Label4").Text
        dr("产品类别") = e.Form.Controls("Label14").Text
        dr("借货单价") = eRewriteno
        dr("折扣") = eDiscount1
        dr("借出数量") = eNo
        dr("未还数量") = eNo
        dr("归还数量") = 0
        dr("借货日期") = e.Form.Controls("DateTimePicker1").Value
        dr("到期日期") = eEnd
        dr("小计") = eTod

        GlobalProperties.DataTables("借货统计").LoadFilter = " [业主姓名] = '" & Replace(eDiscount, "'", "''") & "'"
        GlobalProperties.DataTables("借货统计").Load(True)
        Dim bb As DataRow = GlobalProperties.DataTables("借货统计").Find("[业主姓名] = '" & Replace(eDiscount, "'", "''") & "' ", "", 0)

        If Not bb Is Nothing Then '查找到了
            ' The owner already has a totals row, so the quantities and deposit are added on top
            ' of it and the record is marked as not finished.
            bb("借出数量") = Val(bb("借出数量")) + Val(eNo)
            bb("未还数量") = Val(bb("未还数量")) + Val(eNo)
            bb("押金") = Val(bb("押金")) + Val(eTod)
            bb("完成状态") = False
        Else '没有查找到
            ' This is the owner's first loan, so a totals row is started with nothing returned and
            ' no deposit refunded.
            Dim cc As DataRow = GlobalProperties.DataTables("借货统计").AddNew(1)
            cc("业主姓名") = eDiscount
            cc("借货日期") = e.Form.Controls("DateTimePicker1").Value
            cc("借出数量") = eNo
            cc("未还数量") = eNo
            cc("押金") = eTod
            cc("归还数量") = 0
            cc("返还押金") = 0
        End If
        ' This finds the stock row only among rows already loaded in 库存统计, which is not reloaded
        ' here. The product from Label6 must have been loaded earlier, for example by the query
        ' button.
        Dim drr As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(eNonotaxed, "'", "''") & "' ", "", 0)
        ' Lent and outstanding counts rise by the quantity while available and remaining counts
        ' fall by it. For example, lending 3 against 50 available leaves 47. Val turns non-numeric
        ' text into 0.
        drr("借出数量") = Val(drr("借出数量")) + Val(eNo)
        drr("可用数量") = Val(drr("可用数量")) - Val(eNo)
        drr("剩余数量") = Val(drr("剩余数量")) - Val(eNo)
        drr("未还数量") = Val(drr("未还数量")) + Val(eNo)
        drr("产品押金") = Val(drr("产品押金")) + Val(eTod)
        ' One save writes the loan row, the owner totals and the stock row together.
        GlobalProperties.DataTables.Save()
        ' Clearing and disabling the quantity box makes a second click stop at the empty-quantity
        ' check, so the same loan is not registered twice.
        e.Form.Controls("数量").Value = ""
        e.Form.Controls("数量").Enabled = False
        e.Form.Controls("成功").Text = "数据增加成功!"
        e.Form.Controls("错误").Text = ""
    End Sub

    Public Sub Click_bad92544(ByVal e As ControlEventArgs)


        Dim p13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13") '提示图片
        If GlobalProperties.Tables("账户管理").Rows.Count = 0 Then
            p13.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请先选择要修改权限的用户!"
            e.Form.Controls("成功").Text = ""
            Exit Sub
        Else
            e.Form.Controls("登录账号").Value = GlobalProperties.Tables("账户管理").Current("用户账号")
            e.Form.Controls("用户名称").Value = GlobalProperties.Tables("账户管理").Current("用户姓名")
            e.Form.Controls("登录密码").Value = ""
            e.Form.Controls("重复密码").Value = ""
            ' Account, name and password boxes are locked, so only the permission boxes can
            ' change.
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
            ' Hiding Add and showing Modify means the edit goes through the modify path, not a new
            ' account.
            e.Form.Controls("增加").Visible = False
            e.Form.Controls("修改").Visible = True
        End If
    End Sub

    Public Sub Enter_bd5ea363(ByVal e As ControlEventArgs) '用户账号获得焦点


        Dim p13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        p13.Image = GlobalProperties.GetImage("")
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""
    End Sub

    Public Sub KeyPress_bd5ea363(ByVal e As ControlKeyPressEventArgs) '用户账号输入时不允许输入汉字


        ' Only digits, lowercase letters and control keys such as Backspace get through.
        ' Char.IsNumber also accepts other Unicode digits, such as full-width ones.
        If Char.IsNumber(e.KeyChar) OrElse Char.IsLower(e.KeyChar) Then

        ElseIf Char.IsControl(e.KeyChar) Then

        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub TextChanged_bf3e1b6a(ByVal e As ControlEventArgs) '输入时隐藏提示图片


        Dim p16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        p16.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    Public Sub Enter_bf3e1b6a(ByVal e As ControlEventArgs) '聚焦时提示框显示


        Dim p6 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox6")
        p6.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_bf3e1b6a(ByVal e As ControlEventArgs) '失去焦点时提示框隐藏


        Dim p6 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox6")
        p6.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub
    '=================控件事件代码结束===================

End Module
