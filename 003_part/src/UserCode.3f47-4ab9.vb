' Handles events on a borrowing form: returning borrowed items, resetting the form for a new
' borrowing entry, and small visual cues. The return click reads the quantity and refund from the
' form and updates the current 借货记录 row. It then loads and updates the matching 借货统计 row by owner
' and the 库存统计 row by product, adds a 还货记录 row, saves all tables in one call and rebuilds the 借货记录
' total. Focus handlers swap icons, and text-change handlers clear a status picture and message.
Imports Foxtable
Imports Foxtable.Controls

Partial Public Module UserCode
	'控件的TextChanged事件 (在 首次加载控件时 有啊啊提示 )
    Public Sub TextChanged_3f472314(ByVal e As ControlEventArgs)  '不清除自己赋值给文本框的地址 影响查询

        ' Clears the status icon and message whenever the text changes, so a hint left by an
        ' earlier action does not stay beside new input.
        Dim PictureBox16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16") '获取控件
        PictureBox16.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

	'控件的Enter事件 (鼠标进入时 效果)
    Public Sub Enter_3f472314(ByVal e As ControlEventArgs)
        ' Shows the highlight icon while the control has focus; the matching Leave handler
        ' restores the normal icon.
        Dim PictureBox12 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox12") '获取控件
        PictureBox12.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

	'控件的Leave事件 (离开时 效果)
    Public Sub Leave_3f472314(ByVal e As ControlEventArgs)
        Dim PictureBox12 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox12") '获取控件
        PictureBox12.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub

	'控件的Click事件 (点击归还 事件)
    Public Sub Click_41c4a88e(ByVal e As ControlEventArgs)
        Dim refund As String = e.Form.Controls("小计提示").Text
        ' Trim removes any of the listed characters, including the space and colon, from both
        ' ends. It does not remove the phrase as a whole, so "应退还金额: 25 元" becomes "25".
        refund = refund.Trim("应退还金额: 元".ToCharArray())  '去除空格 文本

        Dim _num As Integer = e.Form.Controls("归还数量").Value
        '开始 更新 数据
        '更新 借货记录   减 未还 数量 /// 加 归还数量 减 小计
        Dim jh_dr As DataRow = GlobalProperties.DataTables("借货记录").Find("[ID] = '" & GlobalProperties.Tables("借货记录").Current("id") & "' ", "", 0) '筛选出的 数据行
        ' The check runs before 未还数量 is reduced; after the subtraction it would compare against
        ' the smaller remainder.
        If Val(_num) = Val(jh_dr("未还数量")) Then
            jh_dr("完成状态") = True
        End If

        ' For example, with 5 outstanding and 2 returned, 未还数量 becomes 3 and 归还数量 grows by 2. 小计
        ' drops by the parsed refund.
        jh_dr("未还数量") = Val(jh_dr("未还数量")) - Val(_num)
        jh_dr("归还数量") = Val(jh_dr("归还数量")) + Val(_num)
        jh_dr("小计") = Val(jh_dr("小计")) - Val(refund)
        jh_dr("还货日期") = e.Form.Controls("DateTimePicker1").Value

        '更新 借货统计 减 未还数量 + 归还数量  / 返还押金
        GlobalProperties.DataTables("借货统计").LoadFilter = " [业主姓名] = '" & Replace(GlobalProperties.Tables("借货记录").Current("业主姓名") & "", "'", "''") & "'"
        ' Loads only this owner's 借货统计 rows, doubling single quotes so a name containing an
        ' apostrophe still forms a valid filter. Find then searches that loaded set.
        GlobalProperties.DataTables("借货统计").Load(True)

        Dim jt_dr As DataRow = GlobalProperties.DataTables("借货统计").Find("[业主姓名] = '" & Replace(GlobalProperties.Tables("借货记录").Current("业主姓名") & "", "'", "''") & "' ", "", 0) '筛选出的 数据行
        ' As with 借货记录, completion and the return date are decided before the owner's outstanding
        ' count is reduced.
        If Val(_num) = Val(jt_dr("未还数量")) Then
            jt_dr("完成状态") = True
            jt_dr("归还日期") = e.Form.Controls("DateTimePicker1").Value
        End If
        jt_dr("归还数量") = Val(jt_dr("归还数量")) + Val(_num)
        jt_dr("未还数量") = Val(jt_dr("未还数量")) - Val(_num)
        jt_dr("返还押金") = Val(jt_dr("返还押金")) + Val(refund)


        '更新 库存统计 加 剩余 可用数量 + 归还数量 / 减 未还数量  / 减 押金 押金
        GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(GlobalProperties.Tables("借货记录").Current("产品编号") & "", "'", "''") & "'"
        ' Loads and finds the stock row for the borrowed product the same way, keyed by 产品编号.
        GlobalProperties.DataTables("库存统计").Load(True)
        Dim kc_dr As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(GlobalProperties.Tables("借货记录").Current("产品编号") & "", "'", "''") & "' ", "", 0) '筛选出的 数据行  '转为字符串 连接
        ' Returned items go back into both remaining and available stock, for example 10 plus 2
        ' gives 12. The deposit held drops by the refund.
        kc_dr("剩余数量") = Val(kc_dr("剩余数量")) + Val(_num)
        kc_dr("可用数量") = Val(kc_dr("可用数量")) + Val(_num)
        kc_dr("归还数量") = Val(kc_dr("归还数量")) + Val(_num)
        kc_dr("未还数量") = Val(kc_dr("未还数量")) - Val(_num)
        kc_dr("产品押金") = Val(kc_dr("产品押金")) - Val(refund)
        '还货记录 信息 行
        Dim dr As DataRow = GlobalProperties.DataTables("还货记录").AddNew(1)
        dr("借货日期") = GlobalProperties.Tables("借货记录").Current("借货日期")
        dr("产品编号") = GlobalProperties.Tables("借货记录").Current("产品编号")
        dr("产品名称") = GlobalProperties.Tables("借货记录").Current("产品名称")
        dr("产品类别") = GlobalProperties.Tables("借货记录").Current("产品类别")
        dr("借货单价") = GlobalProperties.Tables("借货记录").Current("借货单价")
        dr("折扣") = GlobalProperties.Tables("借货记录").Current("折扣")
        dr("归还数量") = e.Form.Controls("归还数量").Value
        dr("返还押金") = refund
        dr("还货日期") = e.Form.Controls("DateTimePicker1").Value
        dr("业主姓名") = GlobalProperties.Tables("借货记录").Current("业主姓名")
        dr("借货ID") = GlobalProperties.Tables("借货记录").Current("id")

        ' One save commits the changes to all four tables after every row has been updated.
        GlobalProperties.DataTables.Save()
        '赋值 完成 清空 控件 提示 等
        e.Form.Controls("归还数量").Value = ""
        ' The label that supplied the refund text now shows the success message, while the other
        ' labels echo the quantity and amount.
        e.Form.Controls("小计提示").Text = "还货成功!"
        e.Form.Controls("数量").Text = "还货数量: " & _num
        e.Form.Controls("小计").Text = "退款金额:" & refund & " 元"

        Dim tbl As Table = GlobalProperties.Tables("借货记录")
        ' Redraw is paused so the grid refreshes once at ResumeRedraw. The total is rebuilt
        ' because 未还数量 and 小计 have just changed.
        tbl.StopRedraw()    '停止重绘
        tbl.SubtotalGroups.Clear() '清除之前的小计分组，避免重复
        tbl.GroupAboveData = False  '汇总行位于数据下方
        tbl.TreeVisible = False '使分组非树型
        tbl.SpillNode = True    '分组溢出式
        '***************************************小计***********************************************
        Dim Group As New SubtotalGroup
        Group.Aggregate = AggregateEnum.Sum  '求和计算
        ' "*" puts all rows in one group, giving a single 总计 row that sums the two listed columns
        ' below the data.
        Group.GroupOn = "*" '凡有第一行重复数据 全部合一组
        Group.TotalOn = "未还数量,小计" '汇总列
        Group.Caption = "总计:"
        tbl.SubtotalGroups.Add(Group)
        tbl.Subtotal(False)
        tbl.ResumeRedraw()

        ' Scrolls to the final row, where the total sits because GroupAboveData is False.
        tbl.ShowCell(tbl.Rows.Count(True) - 1, 0)  '移动到最后一行
    End Sub

	'控件的TextChanged事件 (在 首次加载控件时 有啊啊提示 )
    Public Sub TextChanged_429e6d33(ByVal e As ControlEventArgs)  '不清除自己赋值给文本框的地址 影响查询

        ' Same reset as the first text handler: clears the status icon and message on any text
        ' change.
        Dim PictureBox16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16") '获取控件
        PictureBox16.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

	'控件的Enter事件 (鼠标进入时 效果)
    Public Sub Enter_429e6d33(ByVal e As ControlEventArgs)
        ' Focus cue for this control, reverted by its Leave handler.
        Dim PictureBox7 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox7") '获取控件
        PictureBox7.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

	'控件的Leave事件 (离开时 效果)
    Public Sub Leave_429e6d33(ByVal e As ControlEventArgs)
        Dim PictureBox7 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox7") '获取控件
        PictureBox7.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub

	'控件的Click事件 (新增借货 单 信息 数量 小计 清空)
    Public Sub Click_4ab97bb9(ByVal e As ControlEventArgs)
        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1") '获取控件
        ' The date picker defaults to three years from today.
        DateTimePicker1.Value = DateTime.Today.AddYears(3) '设置初始值 3年后日期
        Dim RadioButton2 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton2") '选择单选框
        RadioButton2.Checked = True
        '开始 清空 数据 文本
        e.Form.Controls("TextBox1").Value = ""
        ' Shows Button1 and hides Button9 for a new entry. TextBox3 to TextBox5 stay disabled
        ' while the other inputs are enabled and cleared.
        e.Form.Controls("Button1").Visible = True
        e.Form.Controls("Button9").Visible = False


        e.Form.Controls("TextBox1").Enabled = True
        e.Form.Controls("TextBox2").Enabled = True
        e.Form.Controls("TextBox2").Value = ""
        e.Form.Controls("TextBox3").Enabled = False
        e.Form.Controls("TextBox4").Enabled = False
        e.Form.Controls("TextBox5").Enabled = False
        e.Form.Controls("ComboBox1").Enabled = True
        e.Form.Controls("TextBox6").Enabled = True
        e.Form.Controls("TextBox6").Value = ""
        e.Form.Controls("ComboBox1").Value = ""
        e.Form.Controls("数量").Enabled = True
        e.Form.Controls("数量").Value = ""
        e.Form.Controls("TextBox7").Value = ""
        e.Form.Controls("DateTimePicker1").Enabled = True  '时间开关 启用

        '清除 信息 提醒
        Dim PictureBox16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16") '获取控件
        ' Also clears any status hint, as the text-change handlers do.
        PictureBox16.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

End Module
