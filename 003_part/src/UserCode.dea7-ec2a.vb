' Event handlers for inventory, lending, stock query and account forms, all working on shared
' tables. The 库存统计 table carries two filters: LoadFilter decides which rows are fetched by Load,
' and Filter then narrows the loaded rows on screen. Each handler must set LoadFilter before
' calling Load, because the value stays on the table between handlers. The lending handlers check
' a typed quantity against the current stock row and price it. The account handler deletes the
' current 账户管理 row, saves it and rebuilds the tree. Option Compare Text makes string comparisons
' in this module, such as f3 > "", ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Sub AfterLoad_dea74111(ByVal e As FormEventArgs)
        ' LoadFilter is emptied before Load because an earlier query may have left its own
        ' condition on the table, which would otherwise limit this load.
        GlobalProperties.DataTables("库存统计").LoadFilter = ""
        GlobalProperties.DataTables("库存统计").Load(True) '设置筛选后重新载入表所有数据
        GlobalProperties.DataTables("产品类别").LoadFilter = ""
        GlobalProperties.DataTables("产品类别").Load(True)
        e.Form.Controls("TreeView1").BuildTree("产品类别", "类别名称")
    End Sub

    Sub Click_e13a6e9b(ByVal e As ControlEventArgs) '统计类型填充值
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-<未还统计> ]☆☆☆"
        ' Only rows with fewer returned than lent are fetched here; the on-screen Filter built
        ' below narrows that set further.
        GlobalProperties.DataTables("库存统计").LoadFilter = " [归还数量] < [借出数量]"
        GlobalProperties.DataTables("库存统计").Load

        ' The argument alternates column name and width, so 产品编号 is shown 80 wide, 产品类别 70 wide,
        ' and so on.
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|借出数量|60|归还数量|60|剩余数量|60|可用数量|60|未还数量|82")

        Dim f3 As String '声明一整体筛选变换
        Dim f1 As String '声明一个单独筛选条件
        '单元格筛选
        f1 = e.Form.Controls("ComboBox1").Value
        ' Doubling single quotes keeps a value such as a'b inside the quoted literal as 'a''b'.
        If Not f1 Is Nothing Then f3 = "产品类别 = '" & Replace(e.Form.Controls("ComboBox1").Value, "'", "''") & "'"
        f1 = Nothing
        f1 = e.Form.Controls("TextBox1").Value
        If Not f1 Is Nothing Then
            ' " And " is added only when a condition already exists, so the expression never
            ' starts with And. Category A with code 12 gives 产品类别 = 'A' And 产品编号 like '%12%'.
            If f3 > "" Then f3 = f3 & " And "
            f3 = f3 & "产品编号 like '%" & Replace(e.Form.Controls("TextBox1").Value, "'", "''") & "%' "
        End If
        f1 = Nothing
        f1 = e.Form.Controls("TextBox2").Value
        If Not f1 Is Nothing Then
            If f3 > "" Then f3 = f3 & " And "
            f3 = f3 & "产品名称 like '%" & Replace(e.Form.Controls("TextBox2").Value, "'", "''") & "%' "
        End If
        f1 = Nothing
        ' When all three inputs are empty, the previous Filter is cleared.
        If f3 > "" Then GlobalProperties.Tables("库存统计").Filter = f3 Else GlobalProperties.Tables("库存统计").Filter = ""
        '----------------------------------------------------------------------------------------------------------

        '对表进行分组求和计算

        With GlobalProperties.Tables("库存统计")
            .StopRedraw()

            ' Old groups are cleared first; without this, each click would add two more subtotal
            ' groups.
            .SubtotalGroups.Clear()
            .GroupAboveData = False
            .TreeVisible = False
            .SpillNode = True

            Dim grp1 As New SubtotalGroup
            grp1.Aggregate = AggregateEnum.Sum
            grp1.GroupOn = "产品类别"
            grp1.TotalOn = "借出数量,归还数量,剩余数量,可用数量,未还数量"
            ' {0} is replaced by the group's category value in each subtotal row caption.
            grp1.Caption = "{0} 小计:"
            .SubtotalGroups.Add(grp1)
            Dim grp2 As New SubtotalGroup
            grp2.Aggregate = AggregateEnum.Sum
            ' "*" puts every row in a single group, so this group yields the grand total row.
            grp2.GroupOn = "*"
            grp2.TotalOn = "借出数量,归还数量,剩余数量,可用数量,未还数量"
            grp2.Caption = "总计:"
            .SubtotalGroups.Add(grp2)

            '执行分组求和
            .Subtotal(False)

            .ResumeRedraw()

            '滚到表末尾以显示最后一个汇总行
            .ShowCell(.Rows.Count - 1, 0)
        End With

    End Sub

    Sub TextChanged_ea6a6002(ByVal e As ControlEventArgs)

        Dim d As String
        ' The checks run in order, and the first failure clears 成功, shows its message and disables
        ' Button2. Only input that passes all of them enables the button.
        If e.Sender.Text = "" Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = "请输入借出数量!"
            e.Form.Controls("Button2").Enabled = False
        ElseIf e.Sender.Text = 0 Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = "借出数量不能为 0 !"
            e.Form.Controls("Button2").Enabled = False
        ElseIf e.Sender.Text.Substring(0, 1) = 0 Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = "借出数量格式不正确 !"
            e.Form.Controls("Button2").Enabled = False
        ElseIf Val(e.Sender.Text) > Val(GlobalProperties.Tables("库存统计").Current("可用数量")) Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = "可用库存不足!"
            e.Form.Controls("Button2").Enabled = False

        Else
            d = e.Form.Controls("折扣率").Text
            ' Spaces and 折 are stripped from both ends, so 8折 becomes 8. With 销售单价 100, d = 8 and
            ' quantity 3, the label shows 2400.
            d = d.Trim(" "c, "折"c)
            e.Form.Controls("成功").Text = "小计: " & Val(GlobalProperties.Tables("库存统计").Current("销售单价")) * Val(d) * Val(e.Sender.Text) & " 元"
            e.Form.Controls("错误").Text = ""
            e.Form.Controls("Button2").Enabled = True

        End If
    End Sub
    Sub KeyPress_ea6a6002(ByVal e As ControlKeyPressEventArgs)
        ' Only digits and control keys such as backspace are accepted, so typed input stays a
        ' whole number for the checks above.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    Sub TextChanged_ea96e9b2(ByVal e As ControlEventArgs)
        e.Form.Controls("PictureBox16").Image = GlobalProperties.GetImage("") '恢复原图标

        e.Form.Controls("信息提示").Text = ""
    End Sub

    Sub Enter_ea96e9b2(ByVal e As ControlEventArgs)
        e.Form.Controls("PictureBox9").Image = GlobalProperties.GetImage("Images\32 (18).png")

    End Sub

    Sub Leave_ea96e9b2(ByVal e As ControlEventArgs)
        e.Form.Controls("PictureBox9").Image = GlobalProperties.GetImage("Images\b (23).png") '恢复原图标
    End Sub

    Sub KeyPress_ea96e9b2(ByVal e As ControlKeyPressEventArgs)
        ' Unlike the quantity box, this one also accepts a decimal point.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> "." Then
            e.Cancel = True
        End If
    End Sub

    Sub Click_eb0bc6cb(ByVal e As ControlEventArgs) '查询按钮的事件
        Dim Cx As String
        Dim f1 As String = e.Form.Controls("ComboBox1").Value '赋值于下拉框字符串
        Dim f2 As String = e.Form.Controls("ComboBox2").Value 'f2 赋值于 查询类型 对应的字符串
        Cx = e.Form.Controls("TextBox1").Value '赋值于文本框字符串
        Dim Y As String = e.Form.Controls("TextBox2").Value '赋值于业主姓名
        ' The owner name is checked before the search text, so an empty name is reported first.
        If Y = "" Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = ""
            e.Form.Controls("数量").Enabled = False
            MessageBox.Show("请填写业主姓名,不能留空!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf f1 = "产品编号" AndAlso Cx = "" Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = ""
            e.Form.Controls("数量").Enabled = False
            MessageBox.Show("请输入要查询的产品编号,不能留空!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf f1 = "产品名称" AndAlso Cx = "" Then
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = ""
            e.Form.Controls("数量").Enabled = False
            MessageBox.Show("请输入要查询的产品名称,不能留空!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            e.Form.Controls("数量").Enabled = True
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("错误").Text = ""

            ' If f1 or f2 matches none of the four branches, LoadFilter keeps its previous value
            ' and Load reuses it.
            If f1 = "产品编号" AndAlso f2 = "精确" Then
                GlobalProperties.DataTables("库存统计").LoadFilter = "[产品编号] = '" & Replace(Cx, "'", "''") & "' "
            ElseIf f1 = "产品编号" AndAlso f2 = "匹配" Then
                GlobalProperties.DataTables("库存统计").LoadFilter = "[产品编号] like '%" & Replace(Cx, "'", "''") & "%' "
            ElseIf f1 = "产品名称" AndAlso f2 = "精确" Then
                GlobalProperties.DataTables("库存统计").LoadFilter = "[产品名称] = '" & Replace(Cx, "'", "''") & "' "
            ElseIf f1 = "产品名称" AndAlso f2 = "匹配" Then
                GlobalProperties.DataTables("库存统计").LoadFilter = "[产品名称] like '%" & Replace(Cx, "'", "''") & "%' "

            End If
            GlobalProperties.DataTables("库存统计").Load(True)
            ' The on-screen Filter left by the statistics button is cleared so it cannot hide the
            ' rows just loaded.
            GlobalProperties.Tables("库存统计").Filter = ""

        End If
    End Sub

    Sub Click_ec2aa9ba(ByVal e As ControlEventArgs) '删除用户的事件
        Dim result As DialogResult '声明一个对话框返回值
        Dim pic As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        ' An empty table means there is no current row to delete.
        If GlobalProperties.Tables("账户管理").Rows.Count = 0 Then
            pic.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请先选择要删除的用户!"
            e.Form.Controls("成功").Text = ""
        ElseIf GlobalProperties.Tables("账户管理").Current("用户状态") = True Then
            pic.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "用户[ " & GlobalProperties.Tables("账户管理").Current("用户账号") & " ]正处于登录状态,系统禁止删除!"
            e.Form.Controls("成功").Text = ""
        Else
            result = MessageBox.Show("确定要删除[ " & GlobalProperties.Tables("账户管理").Current("用户账号") & " ]用户吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = DialogResult.OK Then
                ' Save is called right after Delete so the removal is stored. The tree is rebuilt
                ' afterwards so it no longer lists the account.
                GlobalProperties.Tables("账户管理").Current.Delete()
                GlobalProperties.DataTables("账户管理").Save()

                e.Form.Controls("TreeView1").BuildTree("账户管理", "用户账号")

                pic.Image = GlobalProperties.GetImage("Images\exclamation.png")
                pic.Image = GlobalProperties.GetImage("Images\5.png")
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("成功").Text = "删除用户成功!"
            End If
        End If

    End Sub

End Module
