' Event handlers for form buttons: switching an account into username-edit mode, deleting a
' product's stock-in record, building a date-ranged stock summary from four transaction tables,
' and locking or unlocking an account. Every handler reads or writes the current row of a Foxtable
' table and reports its outcome through an icon in a picture box and text in status labels. The
' account handlers share the 提示 label for warnings and the 成功 label for success text, clearing one
' whenever they fill the other. Option Compare Text makes this module's string comparisons ignore
' case.
Option Compare Text
Imports Foxtable
Imports Foxtable.Poly

Public Module UserCode
'此处可放置方法,代码将提示在宏编辑器中

    Public Sub Click_27c901bb(ByVal e As Foxtable.ControlEventArgs)
        Dim x As WinForm.PictureBox = e.Form.Controls("PictureBox13")
        ' With no account rows, the form resets to a selection state: editing fields are disabled,
        ' labels show 未知, and the tree and Panel1 stay enabled so an account can be picked.
        If Tables("账户管理").Rows.Count = 0 Then
            e.Form.Controls("新用户名").Enabled = False
            e.Form.Controls("原密码").Enabled = False
            e.Form.Controls("新密码").Enabled = False
            e.Form.Controls("TreeView1").Enabled = True
            e.Form.Controls("GroupBox4").Enabled = False
            e.Form.Controls("GroupBox1").Enabled = True
            e.Form.Controls("账号").Text = "未知"
            e.Form.Controls("原用户名").Text = "未知"
            e.Form.Controls("新用户名").Text = ""


            x.Image = GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请选择要修改用户名称的账号!"
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("提交").Enabled = False
            e.Form.Controls("取消").Enabled = False
            e.Form.Controls("Panel1").Enabled = True
        Else
            ' Edit mode copies account and name from the current row, then disables TreeView1 and
            ' Panel1 so the selection cannot change while an edit is pending.
            x.Image = GetImage("Images\31 (17).png")
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("成功").Text = "请在左边输入新用户名称,仅限输入中文且最多5个汉字!"
            e.Form.Controls("GroupBox4").Enabled = True
            e.Form.Controls("GroupBox1").Enabled = False
            e.Form.Controls("账号").Text = Tables("账户管理").Current("用户账号")
            e.Form.Controls("原用户名").Text = Tables("账户管理").Current("用户姓名")
            e.Form.Controls("新用户名").Enabled = True
            e.Form.Controls("原密码").Enabled = False
            e.Form.Controls("新密码").Enabled = False
            e.Form.Controls("提交").Enabled = True
            e.Form.Controls("取消").Enabled = True
            e.Form.Controls("TreeView1").Enabled = False
            e.Form.Controls("Panel1").Enabled = False
        End If

    End Sub

    Public Sub Click_28666427(ByVal e As Foxtable.ControlEventArgs)
        ' PictureBox17 is hidden before the prompt, whatever answer is given.
        e.Form.Controls("PictureBox17").Visible = False
        Dim aa As WinForm.PictureBox
        Dim result As DialogResult
        result = MessageBox.Show("确定要删除该条入库记录吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = DialogResult.OK Then
            ' Deletion is refused while the product has any sales or lent quantity, or while it is
            ' frozen; only the third branch writes anything.
            If Tables("库存统计").Current("销售数量") <> "0" OrElse Tables("库存统计").Current("借出数量") <> "0" Then
                aa = e.Form.Controls("PictureBox16")
                aa.Image = GetImage("Images\exclamation.png")
                e.Form.Controls("信息提示").Text = "该产品存在[销售记录或借货记录],系统禁止删除!"
            ElseIf Tables("库存统计").Current("冻结下架") = True Then
                aa = e.Form.Controls("PictureBox16")
                aa.Image = GetImage("Images\exclamation.png")
                e.Form.Controls("信息提示").Text = "该产品已被冻结,系统禁止删除,请先解除冻结!"
            Else
                Dim num As String
                num = Tables("库存统计").Current("产品编号")

                ' Doubling single quotes keeps a product code that contains an apostrophe inside
                ' the filter's string literal.
                DataTables("入库记录").LoadFilter = " [产品编号] = '" & Replace(num, "'", "''") & "'"
                DataTables("入库记录").Load(True)
                ' Deletes the current row of the reloaded 入库记录 table and the current 库存统计 row,
                ' then DataTables.Save writes both deletions back.
                Tables("入库记录").Current.Delete()
                Tables("库存统计").Current.Delete()
                DataTables.Save()

                aa = e.Form.Controls("PictureBox16")
                aa.Image = GetImage("Images\Clear Green Button.png")
                e.Form.Controls("信息提示").Text = "删除产品入库信息成功!"
                ' Panel1 is disabled after a successful delete.
                e.Form.Controls("Panel1").Enabled = False
            End If

        End If
    End Sub

	Public Sub Click_2b2e48bf(e As Foxtable.ControlEventArgs)
		Dim d1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
		Dim d2 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
		Dim code As String
		code = e.Form.Controls("产品编号").Value
        ' An empty product code filters the four tables by date range only; otherwise a LIKE
        ' '%code%' clause is added, so code A1 also matches XA12.
        If code = "" Then
            DataTables("入库记录").LoadFilter = " [入库日期] >= #" & d1.Value & "#  and [入库日期] <= #" & d2.Value & "#"
            DataTables("入库记录").Load(True)

            DataTables("销售数据").LoadFilter = " [销售日期] >= #" & d1.Value & "#  and [销售日期] <= #" & d2.Value & "#"
            DataTables("销售数据").Load(True)

            DataTables("借货记录").LoadFilter = " [借货日期] >= #" & d1.Value & "#  and [借货日期] <= #" & d2.Value & "#"
            DataTables("借货记录").Load(True)

            DataTables("还货记录").LoadFilter = " [还货日期] >= #" & d1.Value & "#  and [还货日期] <= #" & d2.Value & "#"
            DataTables("还货记录").Load(True)
        Else
            Dim safeCode As String = Replace(code, "'", "''")

            DataTables("入库记录").LoadFilter = " [入库日期] >= #" & d1.Value & "#  and [入库日期] <= #" & d2.Value & "# and [产品编号] like '%" & safeCode & "%' "
            DataTables("入库记录").Load(True)

            DataTables("销售数据").LoadFilter = " [销售日期] >= #" & d1.Value & "#  and [销售日期] <= #" & d2.Value & "# and [产品编号] like '%" & safeCode & "%' "
            DataTables("销售数据").Load(True)

            DataTables("借货记录").LoadFilter = " [借货日期] >= #" & d1.Value & "#  and [借货日期] <= #" & d2.Value & "# and [产品编号] like '%" & safeCode & "%' "
            DataTables("借货记录").Load(True)

            DataTables("还货记录").LoadFilter = " [还货日期] >= #" & d1.Value & "#  and [还货日期] <= #" & d2.Value & "# and [产品编号] like '%" & safeCode & "%' "
            DataTables("还货记录").Load(True)
        End If

		' Each builder groups one table by product code and name; the second AddDef argument names
		' the total column that the expressions added later refer to.
		Dim b1 As New GroupTableBuilder("统计表1", DataTables("入库记录"))
		b1.Groups.AddDef("产品编号")
		b1.Groups.AddDef("产品名称")
		b1.Totals.AddDef("入库数量", "进货_数量", False)
		b1.Totals.AddDef("总金额", "进货_金额", False)
		Dim d1_1 As fxDataSource = b1.BuildDataSource()
		Dim b2 As New GroupTableBuilder("统计表2", DataTables("销售数据"))
		b2.Groups.AddDef("产品编号")
		b2.Groups.AddDef("产品名称")
		b2.Totals.AddDef("数量", "销售_数量", False)
		b2.Totals.AddDef("应收金额", "销售_金额", False)
		Dim d2_1 As fxDataSource = b2.BuildDataSource()
		Dim b3 As New GroupTableBuilder("统计表3", DataTables("借货记录"))
		b3.Groups.AddDef("产品编号")
		b3.Groups.AddDef("产品名称")
		b3.Totals.AddDef("借出数量", "借货_数量", False)
		b3.Totals.AddDef("小计", "借货_押金", False)
		Dim d3_1 As fxDataSource = b3.BuildDataSource()
		Dim b4 As New GroupTableBuilder("统计表4", DataTables("还货记录"))
		b4.Groups.AddDef("产品编号")
		b4.Groups.AddDef("产品名称")
		b4.Totals.AddDef("归还数量", "还货_数量", False)
		b4.Totals.AddDef("返还押金", "还货_返还押金", False)
		Dim d4_1 As fxDataSource = b4.BuildDataSource()

		Dim groupCols() As String = {"产品编号", "产品名称"}
		' Each Combine joins another grouped source into d1_1 on product code and name, so d1_1
		' carries the totals from all four tables.
		d1_1.Combine(groupCols, d2_1, groupCols)
		d1_1.Combine(groupCols, d3_1, groupCols)
		d1_1.Combine(groupCols, d4_1, groupCols)
		Tables("数据汇总_Table1").DataSource = d1_1
		With DataTables("数据汇总_Table1").DataCols
			' Missing totals count as 0. For example, 100 in, 30 sold, 10 lent and 4 returned
			' gives 100 - 30 - 10 + 4 = 64. Sales of 500, a deposit of 50 and a returned deposit
			' of 20 give 500 - 50 + 20 = 470.
			.Add("库存_剩余数量", GetType(System.Int32), "IsNull([进货_数量],0) - ISNULL([销售_数量],0) - ISNULL([借货_数量],0) + ISNULL([还货_数量],0)")
			.Add("库存_收入金额", GetType(System.Double), "ISNULL([销售_金额],0) - ISNULL([借货_押金],0) + ISNULL([还货_返还押金],0)")
		End With
		Tables("数据汇总_Table1").AutoSizeCols(2)

        Dim stockInCount As Int32
        Dim saleCount As Int32
        Dim lentCount As Int32
        Dim returnCount As Int32

        ' The label totals are summed over the rows just loaded by the date and code filter, not
        ' over the grouped table.
        stockInCount = DataTables("入库记录").Compute("Sum(入库数量)")
        saleCount = DataTables("销售数据").Compute("Sum(数量)")
        lentCount = DataTables("借货记录").Compute("Sum(借出数量)")
        returnCount = DataTables("还货记录").Compute("Sum(归还数量)")
        e.Form.Controls("Label2").Text = stockInCount
        e.Form.Controls("Label4").Text = saleCount
        e.Form.Controls("Label6").Text = lentCount
        e.Form.Controls("Label8").Text = returnCount

    End Sub

	Public Sub Click_2cf61b46(e As Foxtable.ControlEventArgs)
        Dim z As WinForm.PictureBox = e.Form.Controls("PictureBox13")
        Dim result As DialogResult
        Dim name As String
        ' name is set only when a current row exists; the count check below runs before any field
        ' of the current row is read.
        If Tables("账户管理").Current IsNot Nothing Then
            name = Tables("账户管理").Current("用户账号")
        End If
        Dim row As Foxtable.DataRow
        Dim rw1 As Foxtable.DataRow
        If Tables("账户管理").Rows.Count = 0 Then
            z.Image = GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请先选择要锁定/解锁的用户!"
            e.Form.Controls("成功").Text = ""
        ElseIf Tables("账户管理").Current("用户状态") = True Then
            z.Image = GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "用户[ " & name & " ]正处于登录操作状态,系统禁止锁定操作!"
            e.Form.Controls("成功").Text = ""
        ElseIf Tables("账户管理").Current("账号状态") = False Then
            result = MessageBox.Show("用户[ " & name & " ] 正处于锁定状态,确定要解锁吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = DialogResult.OK Then
                ' The row is found again in the DataTable by the current row's account, with
                ' quotes doubled, and that table alone is saved.
                row = DataTables("账户管理").Find("[用户账号] = '" & Replace(name, "'", "''") & "' ")
                row("账号状态") = True
                DataTables("账户管理").Save()
                z.Image = GetImage("Images\5.png")
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("成功").Text = "解除用户[ " & name & " ]锁定成功,现在可以正常使用!"
            End If
        Else
            result = MessageBox.Show("确定要锁定(禁止)[ " & name & " ] 用户登录吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = DialogResult.OK Then
                rw1 = DataTables("账户管理").Find("[用户账号] = '" & Replace(name, "'", "''") & "' ")
                rw1("账号状态") = False
                DataTables("账户管理").Save()
                z.Image = GetImage("Images\5.png")
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("成功").Text = "锁定(禁止)[ " & name & " ] 用户成功,现在不能正常使用!"
            End If
        End If
    End Sub

End Module
