' Event handlers for several forms: a permission-checked report view, a permission-checked Excel
' export, sales statistics with subtotals, editing an account's permissions, and input and focus
' hints. The report view and the export first reload the current user's row from 账户管理, using the
' account parsed from the 姓名 label. They then act only when that row's permission column is True.
' The permission editor writes the ten checkbox states back into that same table, so the checks
' read whatever it saved last. The clear and modify handlers reset the same account fields,
' checkboxes and 增加/修改 buttons, which returns the form to add mode.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    '检查是否有登录权限
    Public Sub Click_1fcd4604(ByVal e As Foxtable.ControlEventArgs)
        Dim LoginLabel As String = e.Form.Controls("姓名").Text
        ' Trim removes any of these characters from both ends, one at a time, so a label like
        ' "登录账号:[admin]" becomes "admin". An account that itself starts or ends with one of these
        ' characters loses it too.
        Dim TrimChars() As Char = {"登", "录", "账", "号", "[", "]", ":", " "}
        Dim Account As String = LoginLabel.Trim(TrimChars)  '登录账号
        ' Loading with this filter brings only the current user's row from the back end, so Find
        ' then sees fresh permission values. Single quotes are doubled so a name like O'Brien
        ' gives 'O''Brien' in the filter.
        GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & Account.Replace("'", "''") & "'"
        GlobalProperties.DataTables("账户管理").Load(True)
        Dim FindRow As Foxtable.DataRow = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & Account.Replace("'", "''") & "'", "", 0)

        ' The 库存统计 column holds the permission to open the summary form; otherwise a warning is
        ' shown and nothing else changes.
        If FindRow.Item("库存统计") = True Then
            e.Form.Controls("当天数据汇总").Enabled = False
            GlobalProperties.Forms("数据汇总").Open(Int32.MaxValue, Int32.MaxValue)
        Else
            MessageBox.Show("对不起!您没有权限查询!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub
    '智能解决图片
    Public Sub TextChanged_20b2414d(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        PictureBox.Image = GlobalProperties.GetImage("")
        ' Typing in this box clears the hint text left by an earlier action.
        e.Form.Controls("信息提示").Text = ""
    End Sub
    Public Sub Enter_20b2414d(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox8")
        ' Focus entering shows one image in PictureBox8, and Leave below swaps in another, as a
        ' visual focus cue.
        PictureBox.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_20b2414d(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox8")
        PictureBox.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub
    '只能输入数字，电话等
    Public Sub KeyPress_20b2414d(ByVal e As Foxtable.ControlKeyPressEventArgs)
        ' Allows digits, control keys such as Backspace, and ".". Everything else, e.g. "a" or
        ' "-", is cancelled. More than one "." can still be typed.
        If (Not Char.IsDigit(e.KeyChar)) AndAlso (Not Char.IsControl(e.KeyChar)) AndAlso e.KeyChar <> "." Then
            e.Cancel = True
        End If
    End Sub
    '清空
    Public Sub Click_20b9cf9f(ByVal e As Foxtable.ControlEventArgs)
        ' Re-enables and blanks the account fields that a selected row may have filled and locked.
        e.Form.Controls("登录账号").Enabled = True  '按钮状态恢复
        e.Form.Controls("用户名称").Enabled = True
        e.Form.Controls("登录密码").Enabled = True
        e.Form.Controls("重复密码").Enabled = True

        e.Form.Controls("登录账号").Value = ""  '按钮状态恢复
        e.Form.Controls("用户名称").Value = ""
        e.Form.Controls("登录密码").Value = ""
        e.Form.Controls("重复密码").Value = ""

        e.Form.Controls("产品销售").Checked = False
        e.Form.Controls("库存查询").Checked = False
        e.Form.Controls("库存统计").Checked = False
        e.Form.Controls("商品入库").Checked = False
        e.Form.Controls("借货登记").Checked = False
        e.Form.Controls("业主还货").Checked = False
        e.Form.Controls("借货管理").Checked = False
        e.Form.Controls("商品管理").Checked = False
        e.Form.Controls("系统设置").Checked = False
        e.Form.Controls("生成报表").Checked = False  '全部选择false按钮

        ' Back in add mode: 增加 is shown and 修改 is hidden, the same end state the modify handler
        ' leaves.
        e.Form.Controls("增加").Visible = True
        e.Form.Controls("修改").Visible = False
        '智能提示
        Dim PictureBox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        PictureBox.Image = GlobalProperties.GetImage("")

        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""

    End Sub
    '修改
    Public Sub Click_20ed22dc(ByVal e As Foxtable.ControlEventArgs)

        Dim PictureBox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        ' With no rows shown in the 账户管理 table there is no current row to edit, so only a hint is
        ' shown.
        If GlobalProperties.Tables("账户管理").Rows.Count = 0 Then
            PictureBox.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请选择要修改权限的用户!"
            e.Form.Controls("成功").Text = ""
        Else

            Dim checkbox_product_sale As Foxtable.WinForm.CheckBox = e.Form.Controls("产品销售")
            Dim checkbox_stock_query As Foxtable.WinForm.CheckBox = e.Form.Controls("库存查询")
            Dim checkbox_stock_total As Foxtable.WinForm.CheckBox = e.Form.Controls("库存统计")
            Dim checkbox_goods_storage As Foxtable.WinForm.CheckBox = e.Form.Controls("商品入库")
            Dim checkbox_borrow_produce As Foxtable.WinForm.CheckBox = e.Form.Controls("借货登记")
            Dim checkbox_owner_give As Foxtable.WinForm.CheckBox = e.Form.Controls("业主还货")
            Dim checkbox_borrow_manage As Foxtable.WinForm.CheckBox = e.Form.Controls("借货管理")
            Dim checkbox_goods_manage As Foxtable.WinForm.CheckBox = e.Form.Controls("商品管理")
            Dim checkbox_system_set As Foxtable.WinForm.CheckBox = e.Form.Controls("系统设置")
            Dim checkbox_create_report As Foxtable.WinForm.CheckBox = e.Form.Controls("生成报表")

            ' The account comes from the grid's current row. The matching data row is then located
            ' by account so its columns can be written.
            Dim Account As String = GlobalProperties.Tables("账户管理").Current("用户账号")
            Dim FindRow As Foxtable.DataRow = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & Replace(Account, "'", "''") & "' ", "", 0)

            '赋值
            If checkbox_product_sale.Checked = True Then
                FindRow("产品销售") = True
            Else
                FindRow("产品销售") = False
            End If

            ' The 库存查询 checkbox controls two columns: 销售明细 always follows it, so both are granted
            ' or revoked together.
            If checkbox_stock_query.Checked = True Then
                FindRow("库存查询") = True
                FindRow("销售明细") = True
            Else
                FindRow("库存查询") = False
                FindRow("销售明细") = False
            End If

            If checkbox_stock_total.Checked = True Then
                FindRow("库存统计") = True
            Else
                FindRow("库存统计") = False
            End If
            If checkbox_goods_storage.Checked = True Then
                FindRow("商品入库") = True
            Else
                FindRow("商品入库") = False
            End If

            If checkbox_borrow_produce.Checked = True Then
                FindRow("借货登记") = True
            Else
                FindRow("借货登记") = False
            End If

            If checkbox_owner_give.Checked = True Then
                FindRow("业主还货") = True
            Else
                FindRow("业主还货") = False
            End If

            If checkbox_borrow_manage.Checked = True Then
                FindRow("借货管理") = True
            Else
                FindRow("借货管理") = False
            End If

            If checkbox_goods_manage.Checked = True Then
                FindRow("商品管理") = True
            Else
                FindRow("商品管理") = False
            End If

            If checkbox_system_set.Checked = True Then
                FindRow("系统设置") = True
            Else
                FindRow("系统设置") = False
            End If

            If checkbox_create_report.Checked = True Then
                FindRow("生成报表") = True
            Else
                FindRow("生成报表") = False
            End If

            ' Save persists all ten permission columns together. The form is reset only after
            ' saving, so the checkbox states read above are the ones stored.
            GlobalProperties.DataTables("账户管理").Save()
            PictureBox.Image = GlobalProperties.GetImage("Images\5.png")
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("成功").Text = "恭喜你! 修改[ " & Account & " ] 的用户权限成功,下次登录生效!"
            '按钮处理
            e.Form.Controls("登录账号").Value = ""  '按钮状态恢复
            e.Form.Controls("用户名称").Value = ""
            e.Form.Controls("登录密码").Value = ""
            e.Form.Controls("重复密码").Value = ""

            e.Form.Controls("登录账号").Enabled = True  '按钮状态恢复
            e.Form.Controls("用户名称").Enabled = True
            e.Form.Controls("登录密码").Enabled = True
            e.Form.Controls("重复密码").Enabled = True

            checkbox_product_sale.Checked = False
            checkbox_stock_query.Checked = False
            checkbox_stock_total.Checked = False
            checkbox_goods_storage.Checked = False
            checkbox_borrow_produce.Checked = False
            checkbox_owner_give.Checked = False
            checkbox_borrow_manage.Checked = False
            checkbox_goods_manage.Checked = False
            checkbox_system_set.Checked = False
            checkbox_create_report.Checked = False
            e.Form.Controls("增加").Visible = True
            e.Form.Controls("修改").Visible = False
        End If
    End Sub

    '生成报表
    Public Sub Click_222ef534(ByVal e As Foxtable.ControlEventArgs)
        ' The account is read from the 主界面 form's label, not the clicked form. The lookup below
        ' then follows the same steps as the summary permission check.
        Dim LoginLabel As String = GlobalProperties.Forms("主界面").Controls("姓名").Text
        Dim TrimChars() As Char = {"登", "录", "账", "号", "[", "]", ":", " "}
        Dim Account As String = LoginLabel.Trim(TrimChars)  '登录账号
        GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & Account.Replace("'", "''") & "'"
        GlobalProperties.DataTables("账户管理").Load(True)
        Dim FindRow As Foxtable.DataRow = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & Account.Replace("'", "''") & "'", "", 0)

        If FindRow.Item("生成报表") = False Then
            MessageBox.Show("对不起!您没有生成报表的权限!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf GlobalProperties.Tables("库存统计").Rows.Count = 0 Then
            MessageBox.Show("你尚未统计数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' The export includes row numbers and the grid's cell styles. It overwrites
            ' excel\test.xls, a path relative to the program's working folder.
            Dim flags = New SaveExcelFlags
            flags.RowNumber = True
            flags.CellStyle = True
            GlobalProperties.Tables("库存统计").SaveExcel("excel\test.xls", "库存统计", flags)
            ' Starting a process on the file opens it in whatever program the system associates
            ' with .xls.
            Dim p As New Foxtable.Process
            p.File = "excel\test.xls"
            p.Start()
        End If


    End Sub

    '销售统计
    Public Sub Click_2681e01b(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-<销售统计> ]☆☆☆"
        '加载条件
        GlobalProperties.DataTables("库存统计").LoadFilter = " [销售数量] <> '0'"
        GlobalProperties.DataTables("库存统计").Load(True)
        ' The argument alternates column name and width, separated by "|"; columns not listed are
        ' hidden.
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|入库数量|60|销售数量|60|剩余数量|60|可用数量|60|入库日期|82")
        '条件过滤
        Dim TempStr As String

        '首先获取<单选下拉>下拉框的值
        Dim ComboBox As Object = e.Form.Controls("ComboBox1")
        ' Each filled criterion adds one clause, joined with " And ". For example, category 饮料
        ' plus code A1 gives "产品类别 = '饮料' And 产品编号 like '%A1%' ". TempStr starts as Nothing, which
        ' compares as "" in the > "" tests.
        If ComboBox.Value IsNot Nothing Then
            TempStr = "产品类别 = '" & Replace(ComboBox.Value, "'", "''") & "'"
        End If
        ComboBox = Nothing

        Dim TextBox As Object = e.Form.Controls("TextBox1")   '产品编号
        If TextBox.Value IsNot Nothing Then
            If TempStr > "" Then
                TempStr = TempStr & " And "
            End If
            TempStr = TempStr & "产品编号 like '%" & Replace(TextBox.Value, "'", "''") & "%' "
        End If
        TextBox = Nothing

        TextBox = e.Form.Controls("TextBox2") '产品名称
        If TextBox.Value IsNot Nothing Then
            If TempStr > "" Then
                TempStr = TempStr & " And "
            End If
            TempStr = TempStr & "产品名称 like '%" & Replace(TextBox.Value, "'", "''") & "%' "
        End If
        TextBox = Nothing


        ' With no criteria entered, the previous run's filter is cleared.
        If TempStr > "" Then
            GlobalProperties.Tables("库存统计").Filter = TempStr
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If

        With GlobalProperties.Tables("库存统计")
            ' Redraw stays suspended while groups are rebuilt and is resumed once subtotalling is
            ' done.
            .StopRedraw()

            '清除已有的分组和合计设置
            .SubtotalGroups.Clear()
            ' Clearing the old groups first keeps repeated clicks from stacking subtotal rows.
            .GroupAboveData = False
            .TreeVisible = False
            .SpillNode = True

            Dim sg As SubtotalGroup
            '产品类别分组，对销售书亮独立小计
            sg = New SubtotalGroup
            sg.Aggregate = AggregateEnum.Sum
            ' The first level sums the four quantity columns for each product category; "{0}" in
            ' the caption takes the category value.
            sg.GroupOn = "产品类别"
            sg.TotalOn = "入库数量,销售数量,剩余数量,可用数量"
            sg.Caption = "{0} 小计:"
            .SubtotalGroups.Add(sg)

            'GroupLevel为0,对所有数据分组，实现对查询结果进行分组。
            sg = New SubtotalGroup
            sg.Aggregate = AggregateEnum.Sum
            ' Grouping on "*" treats all filtered rows as one group, which yields the grand total
            ' row.
            sg.GroupOn = "*"
            sg.TotalOn = "入库数量,销售数量,剩余数量,可用数量"
            sg.Caption = "总计:"
            .SubtotalGroups.Add(sg)

            '进行合计并展开所有行
            .Subtotal(False)

            .ResumeRedraw()
            ' Scrolls to the last row, which includes subtotal rows, so the grand total below the
            ' data comes into view.
            .ShowCell(.Rows.Count(True) - 1, 0)
        End With

    End Sub
    '禁止非法键
    Public Sub KeyDown_26e5f2fd(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Alt+F4 is cancelled with a notice, so the form cannot be closed by that shortcut.
        If e.Alt AndAlso e.KeyCode = Keys.F4 Then
            MessageBox.Show("请勿非法关闭!", "温馨提示!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            e.Cancel = True
        End If
    End Sub


End Module
