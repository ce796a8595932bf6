' Event handlers for a Foxtable project: login-area buttons, undoing a goods return, preparing the
' stock and date-range forms, filtering keystrokes in text boxes, swapping focus icons, and
' exiting. Data handlers set a DataTable's LoadFilter, call Load, then call Find with the same
' condition, so Find only searches rows that were just loaded. Undo and lookup handlers read the
' Current row of Tables("借货记录") or Tables("还货记录"). Option Compare Text makes string comparisons
' such as the "全部" check ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Validates in a fixed order: the no-sales warning comes before the permission check, so on a
    ''' day with no sales every user sees it. Only when both checks pass is 销售 disabled and 销售明细
    ''' opened.
    ''' </summary>
    Public Sub Click_98e3c7e8(ByVal e As Foxtable.ControlEventArgs) '事件说明:登录,您可以在这里编写代码...
        '销售记录明细权限
        '获取当天日期
        Dim ymd As Date = Date.Today
        '获取用户登录账号
        Dim userid, username As String
        Dim drauthority As DataRow
        username = e.Form.Controls("姓名").Text '登录账号[]:
        ' Trim strips any of the listed characters from both ends, in any order. For example,
        ' "登录账号[abc]:" becomes "abc". An id that itself begins or ends with one of these
        ' characters loses it too.
        userid = username.Trim("登"c, "录"c, "账"c, "号"c, "["c, "]"c, ":"c, " "c)
        '读取账户信息表
        DataTables("账户管理").LoadFilter = "[用户账号] = '" & userid.Replace("'", "''") & "'"
        DataTables("账户管理").Load(True)
        drauthority = DataTables("账户管理").Find("[用户账号] = '" & userid.Replace("'", "''") & "'")
        '判断登录账号是否有权限 销售明细 
        Dim drsale As DataRow
        '读取今天所有订单
        DataTables("销售数据").LoadFilter = " [销售日期] = #" & ymd & "# "
        DataTables("销售数据").Load(True)
        ' Find returns Nothing when no sales row for today was loaded; that result alone picks the
        ' warning branch.
        drsale = DataTables("销售数据").Find("[销售日期] = #" & ymd & "# ")
        If drsale Is Nothing Then
            MessageBox.Show("系统找不到今天的销售记录!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            If drauthority("销售明细") = True Then
                e.Form.Controls("销售").Enabled = False
                Forms("销售明细").Open()
            Else
                MessageBox.Show("对不起!您没有权限查询!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Public Sub Click_9d5c6b42(ByVal e As Foxtable.ControlEventArgs) '事件说明:撤销还货,您可以在这里编写代码...
        ' The guard tests only whether the borrow table holds any rows.
        If Tables("借货记录").Rows.Count = 0 Then
            MessageBox.Show("您尚未选择借货记录!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Loads return records whose 借货ID matches the id of the current borrow row. 撤销还货 opens
            ' only when at least one such record exists.
            DataTables("还货记录").LoadFilter = " [借货ID] = '" & Tables("借货记录").Current("id") & "'"
            DataTables("还货记录").Load(True)
            Dim dr As DataRow
            dr = DataTables("还货记录").Find("[借货ID] = '" & Tables("借货记录").Current("id") & "' ")
            If dr Is Nothing Then
                MessageBox.Show("您选择借货记录尚未有还过货记录!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Forms("撤销还货").Open()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the category drop-down from 类别名称 in 产品类别, then loads 库存统计 with a filter that admits
    ''' only rows whose id is null.
    ''' </summary>
    Public Sub AfterLoad_9d7e7de8(ByVal e As Foxtable.FormEventArgs) '事件说明:库存统计,您可以在这里编写代码...
        Dim cbb1 As WinForm.ComboBox = e.Form.Controls("ComboBox1")
        cbb1.ComboList = DataTables("产品类别").GetComboListString("类别名称")
        DataTables("库存统计").LoadFilter = "[id] Is NULL"
        DataTables("库存统计").Load(True)
    End Sub

    Public Sub TextChanged_9e2328f7(ByVal e As Foxtable.ControlEventArgs) '事件说明:当控件TextChanged时,您可以在这里编写代码...
        ' The text "全部" disables the date range and 产品编号 controls; any other text re-enables all
        ' three.
        If e.Sender.Text = "全部" Then
            e.Form.Controls("DateTimePicker1").Enabled = False
            e.Form.Controls("DateTimePicker2").Enabled = False
            e.Form.Controls("产品编号").Enabled = False
        Else
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = True
            e.Form.Controls("产品编号").Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any edit clears PictureBox16 and 信息提示, so a message shown there disappears as soon as the
    ''' user types.
    ''' </summary>
    Public Sub TextChanged_a0b6758c(ByVal e As Foxtable.ControlEventArgs) '事件说明:当控件TextChanged时,您可以在这里编写代码...
        Dim pb16 As WinForm.PictureBox = e.Form.Controls("PictureBox16")
        pb16.Image = Foxtable.GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    ''' <summary>
    ''' Enter and Leave form a pair that swaps PictureBox10 between two images while this control
    ''' has focus.
    ''' </summary>
    Public Sub Enter_a0b6758c(ByVal e As Foxtable.ControlEventArgs) '事件说明:控件获得焦点时,您可以在这里编写代码...
        Dim pb10 As WinForm.PictureBox = e.Form.Controls("PictureBox10")
        pb10.Image = Foxtable.GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_a0b6758c(ByVal e As Foxtable.ControlEventArgs) '事件说明:控件失去焦点时,您可以在这里编写代码...
        Dim pb10 As WinForm.PictureBox = e.Form.Controls("PictureBox10")
        pb10.Image = Foxtable.GlobalProperties.GetImage("Images\b (23).png")
    End Sub

    Public Sub KeyPress_a0b6758c(ByVal e As Foxtable.ControlKeyPressEventArgs) '事件说明:KeyPress,您可以在这里编写代码...
        ' Digits, control keys such as Backspace, and the period pass; every other key is
        ' cancelled before it reaches the box.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> "." Then
            e.Cancel = True
        End If
    End Sub

    Public Sub AfterLoad_a20efe1d(ByVal e As Foxtable.FormEventArgs) '事件说明:设置时间,您可以在这里编写代码...
        Dim dtp1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim dtp2 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        ' When 当天数据汇总 on 主界面 is disabled, both pickers are set to today and Button2 is clicked so
        ' the query runs at once. Otherwise the range runs from day 1 of the current month to
        ' today; on day 15 that gives days 1 to 15.
        If Forms("主界面").Controls("当天数据汇总").Enabled = False Then
            dtp1.Value = Date.Today
            dtp2.Value = Date.Today
            Dim btn2 As WinForm.Button = e.Form.Controls("Button2")
            btn2.PerformClick()
        Else
            Dim dt As DateTime = Date.Today
            Dim y As Integer = dt.Year
            Dim m As Integer = dt.Month
            Dim bdt As DateTime = New DateTime(y, m, 1)
            dtp1.Value = bdt
            dtp2.Value = dt
        End If
    End Sub

    Public Sub TextChanged_a8834c7b(ByVal e As Foxtable.ControlEventArgs) '事件说明:当控件TextChanged时,您可以在这里编写代码...
        Dim pb16 As WinForm.PictureBox = e.Form.Controls("PictureBox16")
        pb16.Image = Foxtable.GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    Public Sub KeyPress_a8834c7b(ByVal e As Foxtable.ControlKeyPressEventArgs) '事件说明:KeyPress,您可以在这里编写代码...
        ' Punctuation and symbols are dropped. A lowercase key is cancelled and its uppercase form
        ' is written through SelectedText, replacing any selection, so typing "a" inserts "A".
        ' Digits and uppercase letters pass.
        If Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) Then   '禁止输入标点和符号
            e.Cancel = True
        ElseIf Char.IsLower(e.KeyChar) Then   '小写自动变大写
            e.Cancel = True
            e.Sender.SelectedText = e.KeyChar.ToUpper
        End If

    End Sub

    Public Sub Click_aa6b8951(ByVal e As Foxtable.ControlEventArgs) '事件说明:设置,您可以在这里编写代码...
        Forms("系统设置").Open()
    End Sub

    Public Sub Click_ab4fc59f(ByVal e As Foxtable.ControlEventArgs) '事件说明:新增借货,您可以在这里编写代码...
        Forms("借货").Open()
    End Sub

    ''' <summary>
    ''' Reverses one return in three places: the borrow row, the per-owner row in 借货统计 and the
    ''' product row in 库存统计. It then deletes the return and saves. For a return of 3 units with 30
    ''' deposit, the borrow row gets 未还数量 +3, 归还数量 -3 and 小计 +30. 借货统计 gets 返还押金 -30, and 库存统计 gets
    ''' 剩余数量 and 可用数量 -3 and 产品押金 +30.
    ''' </summary>
    Public Sub Click_aba1d8aa(ByVal e As Foxtable.ControlEventArgs) '事件说明:撤销,您可以在这里编写代码...
        '判断是否确定撤销还货?
        Dim myresult As DialogResult = MessageBox.Show("确定要[ 撤销该还货记录 ]吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If myresult = DialogResult.OK Then
            '撤销还货,即将数量加回去未还数量,减掉归还数量
            Dim drhB As DataRow
            ' No Load precedes this Find, so it searches only 借货记录 rows already in memory.
            drhB = DataTables("借货记录").Find("[ID] = '" & Tables("还货记录").Current("借货id") & "' ")
            drhB("完成状态") = False
            ' Val converts the stored values to numbers before adding, so the arithmetic does not
            ' depend on the field types.
            drhB("未还数量") = Val(drhB("未还数量")) + Val(Tables("还货记录").Current("归还数量"))
            drhB("归还数量") = Val(drhB("归还数量")) - Val(Tables("还货记录").Current("归还数量"))
            drhB("小计") = Val(drhB("小计")) + Val(Tables("还货记录").Current("返还押金"))

            Dim drjh As DataRow
            DataTables("借货统计").LoadFilter = " [业主姓名] = '" & (Tables("还货记录").Current("业主姓名") & "").Replace("'", "''") & "'"
            DataTables("借货统计").Load(True)
            drjh = DataTables("借货统计").Find("[业主姓名] = '" & (Tables("还货记录").Current("业主姓名") & "").Replace("'", "''") & "' ")
            drjh("完成状态") = False
            drjh("归还数量") = Val(drjh("归还数量")) - Val(Tables("还货记录").Current("归还数量"))
            drjh("未还数量") = Val(drjh("未还数量")) + Val(Tables("还货记录").Current("归还数量"))
            drjh("返还押金") = Val(drjh("返还押金")) - Val(Tables("还货记录").Current("返还押金"))

            Dim drkc As DataRow
            DataTables("库存统计").LoadFilter = " [产品编号] = '" & Tables("还货记录").Current("产品编号") & "'"
            DataTables("库存统计").Load(True)
            drkc = DataTables("库存统计").Find("[产品编号] = '" & Tables("还货记录").Current("产品编号") & "' ")
            drkc("剩余数量") = Val(drkc("剩余数量")) - Val(Tables("还货记录").Current("归还数量"))
            drkc("可用数量") = Val(drkc("可用数量")) - Val(Tables("还货记录").Current("归还数量"))
            drkc("归还数量") = Val(drkc("归还数量")) - Val(Tables("还货记录").Current("归还数量"))
            drkc("未还数量") = Val(drkc("未还数量")) + Val(Tables("还货记录").Current("归还数量"))
            drkc("产品押金") = Val(drkc("产品押金")) + Val(Tables("还货记录").Current("返还押金"))

            ' The summary text reads the current return row, so it must come before the Delete
            ' below.
            Forms("还货").Controls("小计提示").Text = "撤销数量:" & Tables("还货记录").Current("归还数量") & " ,金额:" & Tables("还货记录").Current("返还押金") & " 元"
            Forms("还货").Controls("确定").Enabled = False

            ' Deleting the current row is the last step that reads it. DataTables.Save then writes
            ' the changes to all three tables and the deletion together.
            Tables("还货记录").Current.Delete()
            DataTables.Save()
            MessageBox.Show("撤销该还货记录成功!", "提示")
        End If
    End Sub

    Public Sub TextChanged_ae4ef7b9(ByVal e As Foxtable.ControlEventArgs) '事件说明:当控件TextChanged时,您可以在这里编写代码...
        Dim pb16 As WinForm.PictureBox = e.Form.Controls("PictureBox16")
        pb16.Image = Foxtable.GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    Public Sub Enter_ae4ef7b9(ByVal e As Foxtable.ControlEventArgs) '事件说明:控件获得焦点时,您可以在这里编写代码...
        Dim pb13 As WinForm.PictureBox = e.Form.Controls("PictureBox13")
        pb13.Image = Foxtable.GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_ae4ef7b9(ByVal e As Foxtable.ControlEventArgs) '事件说明:控件失去焦点时,您可以在这里编写代码...
        Dim pb13 As WinForm.PictureBox = e.Form.Controls("PictureBox13")
        pb13.Image = Foxtable.GlobalProperties.GetImage("Images\b (23).png")
    End Sub

    Public Sub Click_b232ec4b(ByVal e As Foxtable.ControlEventArgs) '事件说明:查看库存,您可以在这里编写代码...
        Forms("库存统计").Open()
    End Sub

    Public Sub Click_b59890fc(ByVal e As Foxtable.ControlEventArgs) '事件说明:退出,您可以在这里编写代码...
        ' On OK, Panel1 is disabled, the account is marked offline and the project exits. On
        ' Cancel, Panel1 is re-enabled.
        Dim myr As DialogResult = MessageBox.Show("确定要退出系统吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If myr = DialogResult.OK Then
            e.Form.Controls("Panel1").Enabled = False
            '改变为离线状态
            Dim userid As String = e.Form.Controls("姓名").Text
            ' Strips the same character set as the login handler, so both resolve the same account
            ' id from the label text.
            userid = userid.Trim(" "c, "登"c, "录"c, "账"c, "号"c, ":"c, "["c, "]"c)
            Dim dr As DataRow
            DataTables("账户管理").LoadFilter = "[用户账号] = '" & userid.Replace("'", "''") & "'"
            DataTables("账户管理").Load(True)
            dr = DataTables("账户管理").Find("[用户账号] = '" & userid.Replace("'", "''") & "' ")
            dr("用户状态") = False
            Forms("主界面").Close()
            Syscmd.Project.Exit(True)
        Else
            e.Form.Controls("Panel1").Enabled = True
        End If
    End Sub

End Module
