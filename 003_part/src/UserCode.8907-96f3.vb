' Event handlers for a Foxtable application's main, sales, lending, report and stock statistics
' forms, all working through shared global tables. The main form's load handler sets button access
' from the current row of 账户管理, pre-loads overdue lending records and shows who is logged in. The
' report handler later reads that login text back from the main form, so the main form must be
' open and its label must keep the "登录账号: [account]" format. Both statistics buttons reload 库存统计
' from the database, narrow it with a local filter built from the same three search controls, and
' then rebuild category subtotals plus a grand total.
Option Compare Text
Imports System
Imports System.Data
Imports System.Math
Imports System.Drawing
Imports Foxtable
Imports Foxtable.Events
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Partial Public Module UserCode

    '主界面加载事件，在窗体加载完成时发生
    Public Sub AfterLoad_89073ecd(ByVal e As Foxtable.FormEventArgs)
        ' A load filter matching only rows with a null id starts the sales table with no data,
        ' until a later search loads rows.
        GlobalProperties.DataTables("销售数据").LoadFilter = "[id] Is NULL"
        GlobalProperties.DataTables("销售数据").Load(True)
        ' Loads only lending records past their due date (today's date is written into a #
        ' literal) whose lent quantity still differs from the returned quantity; the sum of 未还数量
        ' below is taken over just these rows.
        GlobalProperties.DataTables("借货记录").LoadFilter = " [到期日期] < #" & Date.Today & "# and [借出数量] <> [归还数量]"
        GlobalProperties.DataTables("借货记录").Load(True)
        e.Form.Controls("DateTimePicker1").Value = Date.Today
        e.Form.Controls("姓名").Text = "登录账号: " & "[" & GlobalProperties.Tables("账户管理").Current("用户账号") & "]"
        e.Form.Controls("日期").Text = "登录日期: " & Date.Today
        ' Each permission column of the logged-in account row turns one control on or off; the
        ' 库存统计 flag controls both Button3 and Button7.
        If GlobalProperties.Tables("账户管理").Current("产品销售") = True Then
            e.Form.Controls("GroupBox1").Enabled = True
        Else
            e.Form.Controls("GroupBox1").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("销售明细") = True Then
            e.Form.Controls("Button1").Enabled = True
        Else
            e.Form.Controls("Button1").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("库存查询") = True Then
            e.Form.Controls("Button2").Enabled = True
        Else
            e.Form.Controls("Button2").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("库存统计") = True Then
            e.Form.Controls("Button3").Enabled = True
            e.Form.Controls("Button7").Enabled = True
        Else
            e.Form.Controls("Button3").Enabled = False
            e.Form.Controls("Button7").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("商品入库") = True Then
            e.Form.Controls("Button4").Enabled = True
        Else
            e.Form.Controls("Button4").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("借货登记") = True Then
            e.Form.Controls("Button5").Enabled = True
        Else
            e.Form.Controls("Button5").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("业主还货") = True Then
            e.Form.Controls("Button6").Enabled = True
        Else
            e.Form.Controls("Button6").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("商品管理") = True Then
            e.Form.Controls("Button10").Enabled = True
        Else
            e.Form.Controls("Button10").Enabled = False
        End If
        If GlobalProperties.Tables("账户管理").Current("系统设置") = True Then
            e.Form.Controls("Button9").Enabled = True
        Else
            e.Form.Controls("Button9").Enabled = False
        End If
        Dim Jy As Integer = GlobalProperties.DataTables("借货记录").Compute("Sum(未还数量)")
        ' The warning appears only when some overdue quantity remains, and pressing OK opens the
        ' form for handling it.
        If Jy <> 0 Then
            Dim tips As DialogResult
            tips = MessageBox.Show("系统检测到到期未还货的商品数 " & Jy & " 个,请处理", "系统提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            If tips = DialogResult.OK Then
                GlobalProperties.Forms("未还货").Open()
            End If
        End If

    End Sub

    '主界面关闭前事件，在窗体关闭之前发生,Cancel设为True可以取消关闭操作
    Public Sub BeforeClose_89073ecd(ByVal e As Foxtable.FormEventArgs)
        ' Closing is blocked only while Panel1 is enabled, which pushes the user toward the menu's
        ' exit button.
        If e.Form.Controls("Panel1").Enabled = True Then
            Dim tips As DialogResult
            tips = MessageBox.Show("请勿强制关闭!请点击菜单中的【退出】按钮关闭系统!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            If tips = DialogResult.OK Then
                e.Cancel = True
            End If
        End If
    End Sub

    '快过期商品统计窗体 单头文本框“产品类别”的控件事件 <Enter>
    '在控件获得焦点时发生
    Public Sub Enter_8c793133(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("PictureBox3").Visible = True
    End Sub

    '快过期商品统计窗体 单头文本框“产品类别”的控件事件 <Leave>
    '在控件失去焦点时发生
    Public Sub Leave_8c793133(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("PictureBox3").Visible = False
    End Sub

    '快过期商品统计窗体 按钮“Button3”的控件事件 <Click>
    '鼠标左键单击时发生
    Public Sub Click_8f7ca08c(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-<快过期商品统计> ]☆☆☆"
        Dim CurrentDate As System.DateTime = Date.Today
        ' The cutoff is 90 days after today, and the filter uses <=, so items that have already
        ' expired are loaded as well.
        Dim ExpiryLimit As System.DateTime = CurrentDate.AddDays(+90)
        GlobalProperties.DataTables("库存统计").LoadFilter = " [有效期至] <= #" & ExpiryLimit & "# "
        GlobalProperties.DataTables("库存统计").Load(True)
        ' The argument is a list of column name and width pairs; it sets which columns the
        ' statistics grid shows and how wide each one is.
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|入库数量|60|销售数量|60|剩余数量|60|可用数量|60|有效期至|82")
        '产品类别
        Dim filter1 As String
        ' Each search control that has a value adds one clause, with single quotes doubled so the
        ' typed text stays a literal. For example, category 药品 plus code 12 gives "产品类别 = '药品' And
        ' 产品编号 like '%12%' ".
        With e.Form.Controls("ComboBox1")
            If .Value IsNot Nothing Then
                filter1 = "产品类别 = '" & Replace(.Value, "'", "''") & "'"
            End If
        End With
        '产品编号
        With e.Form.Controls("TextBox1")
            If .Value IsNot Nothing Then
                ' Under Option Compare Text, a Nothing string compares as empty, so " And " is
                ' inserted only after an earlier clause exists.
                If filter1 > "" Then filter1 = filter1 & " And "
                filter1 = filter1 & "产品编号 like '%" & Replace(.Value, "'", "''") & "%' "
            End If
        End With
        '产品名称
        With e.Form.Controls("TextBox2")
            If .Value IsNot Nothing Then
                If filter1 > "" Then filter1 = filter1 & " And "
                filter1 = filter1 & "产品名称 like '%" & Replace(.Value, "'", "''") & "%' "
            End If
        End With
        ' With no criterion entered, the table filter is cleared.
        If filter1 > "" Then
            GlobalProperties.Tables("库存统计").Filter = filter1
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If
        ' Redraw is suspended while the subtotal groups are rebuilt. Clearing the groups first
        ' keeps repeated clicks from stacking duplicate subtotal rows.
        With GlobalProperties.Tables("库存统计")
            .StopRedraw()
            .SubtotalGroups.Clear()
            ' Subtotal rows go below the data they total. The {0} in a caption is replaced by the
            ' category value.
            .GroupAboveData = False
            .TreeVisible = False
            .SpillNode = True
            Dim group As Foxtable.SubtotalGroup
            '分组小计1
            group = New Foxtable.SubtotalGroup
            group.Aggregate = AggregateEnum.Sum
            group.GroupOn = "产品类别"
            group.TotalOn = "入库数量,销售数量,剩余数量,可用数量"
            group.Caption = "{0} 小计:"
            .SubtotalGroups.Add(group)
            '总计
            group = New Foxtable.SubtotalGroup
            group.Aggregate = AggregateEnum.Sum
            ' Grouping on "*" produces a single grand total over all rows that remain after the
            ' filter.
            group.GroupOn = "*"
            group.TotalOn = "入库数量,销售数量,剩余数量,可用数量"
            group.Caption = "总计:"
            .SubtotalGroups.Add(group)
            .Subtotal()
            .ResumeRedraw()
            ' Scrolls to the last row counted, including subtotal rows, so the grand total comes
            ' into view.
            .ShowCell(.Rows.Count(True) - 1, 0)
        End With
    End Sub

    '鼠标左键单击时发生
    Public Sub Click_8f97d093(ByVal e As Foxtable.ControlEventArgs)
        ' Returns the sales form to its starting state: both tables are emptied, the price and
        ' discount labels go back to "未知", and the quantity box stays disabled until a product is
        ' chosen again.
        GlobalProperties.DataTables("库存统计").LoadFilter = "[id] Is NULL"
        GlobalProperties.DataTables("库存统计").Load(True)
        GlobalProperties.DataTables("借货记录").LoadFilter = "[id] Is NULL"
        GlobalProperties.DataTables("借货记录").Load(True)
        e.Form.Controls("DateTimePicker1").Value = Date.Today
        e.Form.Controls("Label6").Text = "未知"
        e.Form.Controls("Label4").Text = "未知"
        e.Form.Controls("销售").Text = "未知"
        e.Form.Controls("Label11").Text = "未知"
        e.Form.Controls("折扣率").Text = "未知"
        e.Form.Controls("Label14").Text = "未知"
        e.Form.Controls("数量").Value = ""
        e.Form.Controls("数量").Enabled = False
        e.Form.Controls("TextBox2").Enabled = True
        e.Form.Controls("TextBox2").Text = ""
        e.Form.Controls("TextBox1").Text = ""
        e.Form.Controls("成功").Text = ""
        e.Form.Controls("错误").Text = ""
    End Sub

    '产品销售窗体 数量控件_进入 <Enter>
    '在控件获得焦点时发生
    Public Sub Enter_90be76f6(ByVal e As Foxtable.ControlEventArgs)
        ' Passing an empty name to GetImage clears the status picture, and the message labels are
        ' blanked as well.
        e.Form.Controls("PictureBox13").Image = GlobalProperties.GetImage("")
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""
    End Sub

    '产品销售窗体 数量控件_KeyPress <KeyPress>
    '在控件中有键按下或放开时发生
    Public Sub KeyPress_90be76f6(ByVal e As Foxtable.ControlKeyPressEventArgs)
        ' Only digit keys and control keys such as Backspace get through, so the quantity is typed
        ' as a whole number.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    '报表生成窗体 按钮“Button8”的控件事件 <Click>
    '鼠标左键单击时发生
    Public Sub Click_93bf391b(ByVal e As Foxtable.ControlEventArgs)
        ' The account is recovered from the main form's label. Trim strips any of the characters
        ' in "登录账号[]: " from both ends, so "登录账号: [abc]" becomes "abc".
        Dim str As String = GlobalProperties.Forms("主界面").Controls("姓名").Text
        str = str.Trim("登录账号[]: ".ToCharArray())
        Dim safeStr As String = str.Replace("'", "''")
        ' The account row is reloaded from the database, so the report permission checked here is
        ' the stored value, not a row cached earlier.
        GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & safeStr & "'"
        GlobalProperties.DataTables("账户管理").Load(True)
        Dim 账户管理 As Foxtable.DataRow
        账户管理 = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & safeStr & "'")
        If 账户管理("生成报表") = False Then
            MessageBox.Show("对不起!您没有生成报表的权限!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Exporting stops when the summary table has no rows.
        If GlobalProperties.Tables("数据汇总_Table1").Rows.Count = 0 Then
            MessageBox.Show("尚不存在汇总数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim Flags As Foxtable.SaveExcelFlags
        Flags = New Foxtable.SaveExcelFlags
        Flags.RowNumber = True
        Flags.CellStyle = True
        ' The file is written to a path relative to the working directory, with row numbers and
        ' cell styles kept. The Process then opens it in whatever program the system associates
        ' with .xls files.
        Foxtable.GlobalProperties.Tables("数据汇总_Table1").SaveExcel("excel\数据汇总.xls", "数据汇总_Table1", Flags)
        Dim p As Foxtable.Process = New Foxtable.Process
        p.File = "excel\数据汇总.xls"
        p.Start()
    End Sub

    '借货登记窗体 单头文本框“客户编号”的控件事件 <Enter>
    '在控件获得焦点时发生
    Public Sub Enter_93c0a073(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("PictureBox4").Visible = True
    End Sub

    '借货登记窗体 单头文本框“客户编号”的控件事件 <Leave>
    '在控件失去焦点时发生
    Public Sub Leave_93c0a073(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("PictureBox4").Visible = False
    End Sub

    '借货登记窗体 单头文本框“客户编号”的控件事件 <KeyPress>
    '在控件中有键按下或放开时发生
    Public Sub KeyPress_93c0a073(ByVal e As Foxtable.ControlKeyPressEventArgs)
        ' Like the quantity box, the customer number box accepts only digits and control keys.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    '快过期商品统计窗体 按钮“Button7”的控件事件 <Click>
    '鼠标左键单击时发生
    Public Sub Click_96f3c939(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-<促销统计> ]☆☆☆"
        ' This loads every promoted product whatever its expiry date. The visible columns swap
        ' 入库数量 and 剩余数量 for the lent and returned quantities.
        GlobalProperties.DataTables("库存统计").LoadFilter = " [促销] = true"
        GlobalProperties.DataTables("库存统计").Load(True)
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|销售数量|60|借出数量|60|归还数量|60|可用数量|60|有效期至|82")
        '产品类别
        Dim filter1 As String
        ' The filter is built by the same rules as in the expiring-stock handler, so an empty form
        ' leaves the whole promoted set visible.
        With e.Form.Controls("ComboBox1")
            If .Value IsNot Nothing Then
                filter1 = "产品类别 = '" & Replace(.Value, "'", "''") & "'"
            End If
        End With
        '产品编号
        With e.Form.Controls("TextBox1")
            If .Value IsNot Nothing Then
                If filter1 > "" Then filter1 = filter1 & " And "
                filter1 = filter1 & "产品编号 like '%" & Replace(.Value, "'", "''") & "%' "
            End If
        End With
        '产品名称
        With e.Form.Controls("TextBox2")
            If .Value IsNot Nothing Then
                If filter1 > "" Then filter1 = filter1 & " And "
                filter1 = filter1 & "产品名称 like '%" & Replace(.Value, "'", "''") & "%' "
            End If
        End With
        If filter1 > "" Then
            GlobalProperties.Tables("库存统计").Filter = filter1
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If
        With GlobalProperties.Tables("库存统计")
            .StopRedraw()
            .SubtotalGroups.Clear()
            .GroupAboveData = False
            .TreeVisible = False
            .SpillNode = True
            Dim group As Foxtable.SubtotalGroup
            '分组小计1
            group = New Foxtable.SubtotalGroup
            group.Aggregate = AggregateEnum.Sum
            group.GroupOn = "产品类别"
            ' The totals also cover 借出数量 and 归还数量, and the bracketed caption shows each category
            ' as, for example, "[ 药品 ] 小计:".
            group.TotalOn = "入库数量,销售数量,借出数量,归还数量,可用数量"
            group.Caption = "[ {0} ] 小计:"
            .SubtotalGroups.Add(group)
            '总计
            group = New Foxtable.SubtotalGroup
            group.Aggregate = AggregateEnum.Sum
            group.GroupOn = "*"
            group.TotalOn = "入库数量,销售数量,借出数量,归还数量,可用数量"
            group.Caption = "总计:"
            .SubtotalGroups.Add(group)
            .Subtotal()
            .ResumeRedraw()
            ' After the rebuild, the grid scrolls to its final row, the grand total.
            .ShowCell(.Rows.Count(True) - 1, 0)
        End With
    End Sub

End Module
