' Event handlers for Foxtable forms that work on the 库存统计, 入库记录, 借货记录 and 账户管理 tables. They toggle
' a product's 冻结下架 flag and extend a loan's due date. They set up the loan form with a grand-total
' row and a tree, switch the account form between choosing an account and editing it, and filter
' keystrokes in input boxes. Each handler reads the current row of a GlobalProperties table, and
' edits are written with one DataTables.Save. Option Compare Text makes the string comparisons
' below ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' The current 冻结下架 value of 库存统计 picks the branch, so each click flips the flag. Both branches
    ''' set the same value in 入库记录 and 库存统计 before saving.
    ''' </summary>
    Public Sub Click_72536d24(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("PictureBox17").Visible = False
        If GlobalProperties.Tables("库存统计").Current("冻结下架") = True Then
            Dim result As DialogResult = MessageBox.Show("该商品已被冻结下架,确定要[ 解除冻结 ]吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = DialogResult.OK Then
                Dim 产品编号 As String = GlobalProperties.Tables("库存统计").Current("产品编号")
                ' Single quotes are doubled, so a product number containing ' stays inside the
                ' quoted filter literal. The filter limits what Load brings into 入库记录 to this
                ' product.
                GlobalProperties.DataTables("入库记录").LoadFilter = " [产品编号] = '" & Replace(产品编号, "'", "''") & "'"
                GlobalProperties.DataTables("入库记录").Load(True)
                ' Find with an empty sort and index 0 returns the first matching row, so only that
                ' row in 入库记录 gets the new flag.
                Dim row1 As Foxtable.DataRow = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & Replace(产品编号, "'", "''") & "' ", "", 0)
                row1("冻结下架") = False

                ' Reloading 库存统计 with the same filter makes the product's row loaded, so Find can
                ' locate it.
                GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(产品编号, "'", "''") & "'"
                GlobalProperties.DataTables("库存统计").Load(True)
                Dim row2 As Foxtable.DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(产品编号, "'", "''") & "' ", "", 0)
                row2("冻结下架") = False

                ' One Save writes the changes to both tables together.
                GlobalProperties.DataTables.Save()
                Dim picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
                picturebox.Image = GlobalProperties.GetImage("Images\Clear Green Button.png")
                e.Form.Controls("信息提示").Text = "产品 解除冻结 成功,可以正常使用!"
            End If
        Else
            ' The freeze branch mirrors the unfreeze branch and sets the flag to True.
            Dim result As DialogResult = MessageBox.Show("确定要[ 冻结 ]该产品吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If result = DialogResult.OK Then
                Dim 产品编号 As String = GlobalProperties.Tables("库存统计").Current("产品编号")
                GlobalProperties.DataTables("入库记录").LoadFilter = " [产品编号] = '" & Replace(产品编号, "'", "''") & "'"
                GlobalProperties.DataTables("入库记录").Load(True)
                Dim row1 As Foxtable.DataRow = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & Replace(产品编号, "'", "''") & "' ", "", 0)
                row1("冻结下架") = True

                GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(产品编号, "'", "''") & "'"
                GlobalProperties.DataTables("库存统计").Load(True)
                Dim row2 As Foxtable.DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(产品编号, "'", "''") & "' ", "", 0)
                row2("冻结下架") = True

                GlobalProperties.DataTables.Save()
                Dim picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
                picturebox.Image = GlobalProperties.GetImage("Images\Clear Green Button.png")
                e.Form.Controls("信息提示").Text = "产品 冻结下架 成功,已禁止使用!"
            End If
        End If

    End Sub

    Public Sub Click_78636dc1(ByVal e As Foxtable.ControlEventArgs)
        Dim result As DialogResult = MessageBox.Show("确定要[ 要将该过期借货记录延期一个月 ]吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = DialogResult.OK Then
            ' AndAlso checks the row count first, so Current is never read on an empty table. An
            ' empty table falls through to the zero-quantity message.
            If GlobalProperties.Tables("借货记录").Rows.Count <> 0 AndAlso GlobalProperties.Tables("借货记录").Current("未还数量") <> 0 Then
                ' The DataTable row is located by the id of the current table row, so the edit
                ' goes to the record being displayed.
                Dim row As Foxtable.DataRow = GlobalProperties.DataTables("借货记录").Find("[ID] = '" & GlobalProperties.Tables("借货记录").Current("id") & "' ", "", 0)

                Dim 原日期 As Date = GlobalProperties.Tables("借货记录").Current("到期日期")
                ' AddMonths clamps to the end of the month. For example, Jan 31 plus one month
                ' gives Feb 28, or Feb 29 in a leap year.
                Dim 新日期 As Date = 原日期.AddMonths(1)
                row("到期日期") = 新日期
                GlobalProperties.DataTables.Save()
                MessageBox.Show("成功将该借出商品延期一个月!", "系统提示")
            Else
                MessageBox.Show("该商品未还数量为0,无需延期!", "温馨提示")
            End If

        End If
    End Sub

    ''' <summary>
    ''' With no accounts, the form goes to selection mode: the tree and Panel1 are enabled and the
    ''' edit boxes are disabled. Otherwise it shows the current account's 用户账号 and 用户姓名 and enables
    ''' editing, with each group's Enabled state set the opposite way.
    ''' </summary>
    Public Sub Click_79133855(ByVal e As Foxtable.ControlEventArgs)
        Dim Picturebox13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        If GlobalProperties.Tables("账户管理").Rows.Count = 0 Then
            e.Form.Controls("新用户名").Enabled = False
            e.Form.Controls("原密码").Enabled = False
            e.Form.Controls("新密码").Enabled = False
            e.Form.Controls("TreeView1").Enabled = True
            e.Form.Controls("GroupBox4").Enabled = False
            e.Form.Controls("GroupBox1").Enabled = True
            e.Form.Controls("账号").Text = "未知"
            e.Form.Controls("原用户名").Text = "未知"
            e.Form.Controls("新用户名").Text = ""
            Picturebox13.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请选择要修改密码的账号!"
            e.Form.Controls("成功").Text = ""
            e.Form.Controls("提交").Enabled = False
            e.Form.Controls("取消").Enabled = False
            e.Form.Controls("Panel1").Enabled = True
        Else
            Picturebox13.Image = GlobalProperties.GetImage("Images\31 (17).png")
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("成功").Text = "请在左边输入两次新密码,最多8位数字且两次输入必须一致!"
            e.Form.Controls("GroupBox4").Enabled = True
            e.Form.Controls("GroupBox1").Enabled = False
            e.Form.Controls("账号").Text = GlobalProperties.Tables("账户管理").Current("用户账号")
            e.Form.Controls("原用户名").Text = GlobalProperties.Tables("账户管理").Current("用户姓名")
            e.Form.Controls("新用户名").Enabled = False
            e.Form.Controls("原密码").Enabled = True
            e.Form.Controls("新密码").Enabled = True
            e.Form.Controls("提交").Enabled = True
            e.Form.Controls("取消").Enabled = True
            e.Form.Controls("TreeView1").Enabled = False
            e.Form.Controls("Panel1").Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns the account form to selection mode, using the same enable pattern as the
    ''' empty-account branch of Click_79133855. It also clears the three input values.
    ''' </summary>
    Public Sub Click_79d766f2(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("账号").Text = "未知"
        e.Form.Controls("原用户名").Text = "未知"
        e.Form.Controls("新用户名").Value = ""
        e.Form.Controls("原密码").Value = ""
        e.Form.Controls("新密码").Value = ""
        e.Form.Controls("新用户名").Enabled = False
        Dim picturebox13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        picturebox13.Image = GlobalProperties.GetImage("")
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""
        e.Form.Controls("GroupBox4").Enabled = False
        e.Form.Controls("GroupBox1").Enabled = True
        e.Form.Controls("提交").Enabled = False
        e.Form.Controls("取消").Enabled = False
        e.Form.Controls("TreeView1").Enabled = True
        e.Form.Controls("Panel1").Enabled = True
    End Sub

    ''' <summary>
    ''' Entering the control clears and disables TextBox7.
    ''' </summary>
    Public Sub Enter_7ca624e0(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("TextBox7").Value = ""
        e.Form.Controls("TextBox7").Enabled = False
        Dim picturebox10 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox10")
        picturebox10.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub

    ''' <summary>
    ''' Only loans with 未还数量 not equal to 0 are loaded. A single all-rows group then adds a "总计:"
    ''' line below the data, and the view scrolls to that line.
    ''' </summary>
    Public Sub AfterLoad_7d5af0ac(ByVal e As Foxtable.FormEventArgs)
        Dim datepicker As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        datepicker.Value = Date.Today
        GlobalProperties.DataTables("借货记录").LoadFilter = " [未还数量] <> 0 "
        GlobalProperties.DataTables("借货记录").Load(True)
        With GlobalProperties.Tables("借货记录")
            .StopRedraw() '停止重绘表格
            .SubtotalGroups.Clear() '清空分组
            Dim Group As New Foxtable.SubtotalGroup()
            .GroupAboveData = False '显示分组总计
            .TreeVisible = False '隐藏树形列
            .SpillNode = True '打开向下提起一个层级
            Group.GroupOn = "*" '所有行分到同一组
            Group.Aggregate = Foxtable.AggregateEnum.Sum
            ' The sum is applied to both listed columns in the one all-rows group.
            Group.TotalOn = "未还数量,小计"
            Group.Caption = "总计:"
            .SubtotalGroups.Add(Group)
            .Subtotal(False) '不按树形计算总计
            .ResumeRedraw() '继续重绘表格
            ' Count(True) also counts the subtotal row, and GroupAboveData is False, so the last
            ' index is the total line.
            .ShowCell(.Rows.Count(True) - 1, 0) '当前定位到最后一行
        End With
        ' The levels are separated by "|", so 业主姓名 nodes contain 产品类别 nodes.
        e.Form.Controls("TreeView1").BuildTree("借货记录", "业主姓名|产品类别")
        ' When no outstanding loans are loaded, 归还数量 is disabled.
        If GlobalProperties.Tables("借货记录").Rows.Count = 0 Then
            e.Form.Controls("归还数量").Enabled = False
        End If

    End Sub

    Public Sub Enter_7ec0d781(ByVal e As Foxtable.ControlEventArgs)
        Dim picturebox13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        picturebox13.Image = GlobalProperties.GetImage("")
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""
    End Sub

    ''' <summary>
    ''' Rejects punctuation, symbols, digits and lowercase letters. Uppercase letters, CJK
    ''' characters and control keys such as Backspace pass through.
    ''' </summary>
    Public Sub KeyPress_7ec0d781(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) OrElse Char.IsNumber(e.KeyChar) OrElse Char.IsLower(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' 确定 stays disabled for empty text, or for text whose leading "0" is not followed by ".". For
    ''' example, "0" and "05" disable it, while "0.5", ".5" and "12" enable it.
    ''' </summary>
    Public Sub TextChanged_7ffd3e69(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Text = "" Then
            e.Form.Controls("确定").Enabled = False
        ElseIf e.Sender.Text.Substring(0, 1) = "0" Then
            ' OrElse tests the length first, so Substring(1, 1) is never called on the
            ' one-character text "0".
            If e.Sender.Text.Length < 2 OrElse e.Sender.Text.Substring(1, 1) <> "." Then
                e.Form.Controls("确定").Enabled = False
            Else
                e.Form.Controls("确定").Enabled = True
            End If
        Else
            e.Form.Controls("确定").Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Entering and leaving the same control swap PictureBox7 between two images as a focus cue.
    ''' </summary>
    Public Sub Enter_7ffd3e69(ByVal e As Foxtable.ControlEventArgs)
        Dim picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox7")
        picturebox.Image = GlobalProperties.GetImage("Images\ico2.gif")
    End Sub

    Public Sub Leave_7ffd3e69(ByVal e As Foxtable.ControlEventArgs)
        Dim picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox7")
        picturebox.Image = GlobalProperties.GetImage("Images\b (22).png")
    End Sub

    Public Sub KeyPress_7ffd3e69(ByVal e As Foxtable.ControlKeyPressEventArgs)
        ' Allows only digits, control keys and ".".
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> "." Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Entering the control clears the icon and both message labels left by an earlier attempt.
    ''' </summary>
    Public Sub Enter_86746b7b(ByVal e As Foxtable.ControlEventArgs)
        Dim picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        picturebox.Image = GlobalProperties.GetImage("")
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""
    End Sub

    ''' <summary>
    ''' Allows only digits and control keys such as Backspace.
    ''' </summary>
    Public Sub KeyPress_86746b7b(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

End Module
