' Event handlers for several Foxtable forms, tied to controls and tables by name. One handler
' checks a typed sales quantity against stock and fills in the amount due. Another checks a return
' quantity against the current 借货记录 row and shows the refund. A delete handler removes the current
' 销售数据 row after reversing its counts in 库存统计. The last handlers check the 销售明细 permission before
' opening that form, and filter 借货记录 by a tree node before adding a grand total row. Option
' Compare Text makes string comparisons here ignore case.
Option Compare Text
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Math
Imports System.IO.Path
Imports System.IO
Imports Foxtable
Imports Foxtable.WinForm
Imports Foxtable.Cmd
Imports Foxtable.Web
Imports Foxtable.Lib
Imports System.Windows.Forms

Partial Public Module UserCode

    ''' <summary>
    ''' Runs on each text change of the quantity box. Only the final Else branch enables 客户类型 and
    ''' 收到现金; every other branch disables and clears them and shows PictureBox20.
    ''' </summary>
    Public Sub TextChanged_2f9dd160(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Text = "" Then
            e.Form.Controls("客户类型").Enabled = False
            e.Form.Controls("收到现金").Enabled = False
            e.Form.Controls("错误提示").Text = "请输入销售数量!"
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = True
            e.Form.Controls("客户类型").Value = ""
            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            e.Form.Controls("收到现金").Enabled = False
        Else
            ' The first character is converted to a number for this test, so any leading zero
            ' lands here, such as "0" or "05". The KeyPress handler with the same suffix limits
            ' typed input to digits, so the conversion has a digit to work on.
            If e.Sender.Text.Substring(0, 1) = 0 Then
                e.Form.Controls("客户类型").Enabled = False
                e.Form.Controls("产品提示").Text = "未知"
                e.Form.Controls("收到现金").Enabled = False
                e.Form.Controls("错误提示").Text = "销售数量不能为 0 !"
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("产品提示").Text = ""
                e.Form.Controls("PictureBox20").Visible = True
                e.Form.Controls("出售数量").Text = "未知"
                e.Form.Controls("客户类型").Value = ""
                e.Form.Controls("收到现金").value = ""
                e.Form.Controls("收到现金").Enabled = False
            ElseIf e.Form.Controls("库存数量").Text - e.Sender.Text < 0 Then
                e.Form.Controls("客户类型").Enabled = False
                e.Form.Controls("收到现金").Enabled = False
                e.Form.Controls("产品提示").Text = "未知"
                e.Form.Controls("错误提示").Text = "该产品库存不足本次销售!"
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("产品提示").Text = ""
                e.Form.Controls("PictureBox20").Visible = True
                e.Form.Controls("出售数量").Text = e.Sender.Text
                e.Form.Controls("客户类型").Value = ""
                e.Form.Controls("收到现金").value = ""
                e.Form.Controls("收到现金").Enabled = False
            Else
                e.Form.Controls("客户类型").Enabled = True
                e.Form.Controls("收到现金").Enabled = True
                e.Form.Controls("产品提示").Text = ""
                e.Form.Controls("运输补贴").Text = "0"
                e.Form.Controls("错误提示").Text = "应收金额:" & Val(GlobalProperties.Tables("入库记录").Current("销售单价")) * Val(e.Sender.Text) & " 元"
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("PictureBox20").Visible = False
                e.Form.Controls("出售数量").Text = e.Sender.Text
                e.Form.Controls("客户类型").Value = "零售"
                e.Form.Controls("收到现金").value = Format(Val(GlobalProperties.Tables("入库记录").Current("销售单价")) * Val(e.Sender.Text), "0.0")
                e.Form.Controls("总金额").Text = e.Form.Controls("收到现金").value & " 元"
                e.Form.Controls("收到现金").Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter and Leave swap the PictureBox3 image, so it changes while the control has focus.
    ''' </summary>
    Public Sub Enter_2f9dd160(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox3 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox3")
        PictureBox3.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_2f9dd160(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox3 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox3")
        PictureBox3.Image = GlobalProperties.GetImage("Images\b (21).png")
    End Sub

    ''' <summary>
    ''' Cancels any key that is neither a digit nor a control key such as Backspace, so typed text
    ''' holds only digits.
    ''' </summary>
    Public Sub KeyPress_2f9dd160(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    Public Sub KeyPress_33b5044c(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current sales row and gives its quantity back to stock. It returns early when
    ''' the table has no rows.
    ''' </summary>
    Public Sub Click_34c1886d(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Tables("销售数据").Rows.Count = 0 Then
            MessageBox.Show("您尚未选择要删除的销售数据!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim DH As DialogResult
        DH = MessageBox.Show("确定要[ 删除该条销售记录 ]吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If DH = DialogResult.OK Then
            ' Product number and quantity are read before Delete, because the current row changes
            ' once it is deleted.
            Dim ProductNumber As String = GlobalProperties.Tables("销售数据").Current("产品编号")
            Dim SaleNumber As String = GlobalProperties.Tables("销售数据").Current("数量")
            Dim dr2 As Foxtable.DataRow
            ' Single quotes are doubled so the product number stays a valid string literal in the
            ' filter. Only that product's stock row is loaded before Find takes the first match.
            GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(ProductNumber, "'", "''") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)
            dr2 = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & Replace(ProductNumber, "'", "''") & "' ", "", 0)

            ' Reverses the sale. If 5 units were sold, 销售数量 20 becomes 15, and 剩余数量 30 becomes 35.
            dr2("销售数量") = Val(dr2("销售数量")) - Val(SaleNumber)
            dr2("剩余数量") = Val(dr2("剩余数量")) + Val(SaleNumber)
            dr2("可用数量") = Val(dr2("可用数量")) + Val(SaleNumber)

            GlobalProperties.Tables("销售数据").Current.Delete()
            ' One save writes both the stock change and the deletion.
            GlobalProperties.DataTables.Save()
            MessageBox.Show("删除该条销售数据成功!", "系统提示")
        End If
    End Sub

    ''' <summary>
    ''' Loads all accounts with an empty filter and builds TreeView1 from the 用户账号 column.
    ''' </summary>
    Public Sub AfterLoad_393b37b9(ByVal e As Foxtable.FormEventArgs)
        GlobalProperties.DataTables("账户管理").LoadFilter = ""
        GlobalProperties.DataTables("账户管理").Load(True)
        e.Form.Controls("TreeView1").BuildTree("账户管理", "用户账号")
    End Sub

    ''' <summary>
    ''' Checks the return quantity against the current 借货记录 row. 确定 is enabled only when the
    ''' quantity passes every check.
    ''' </summary>
    Public Sub TextChanged_39563457(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Text = "" Then
            e.Form.Controls("小计提示").Text = "请输入归还数量!"
            e.Form.Controls("确定").Enabled = False
        Else
            ' The exact "0" is tested first so it gets its own message; any other leading zero,
            ' such as "03", is a format error.
            If e.Sender.Text = "0" Then
                e.Form.Controls("小计提示").Text = "数量不能为 0 !"
                e.Form.Controls("确定").Enabled = False
            ElseIf e.Sender.Text.Substring(0, 1) = "0" Then
                e.Form.Controls("小计提示").Text = "输入格式不正确!"
                e.Form.Controls("确定").Enabled = False
            Else
                If Val(e.Sender.Text) > Val(GlobalProperties.Tables("借货记录").Current("未还数量")) Then
                    e.Form.Controls("小计提示").Text = "归还数量过多!"
                    e.Form.Controls("确定").Enabled = False
                Else
                    ' Refund is 借货单价 × 折扣 × quantity. For example, 10 × 0.9 × 3 gives "应退还金额: 27
                    ' 元".
                    e.Form.Controls("小计提示").Text = "应退还金额: " & Val(GlobalProperties.Tables("借货记录").Current("借货单价")) * Val(GlobalProperties.Tables("借货记录").Current("折扣")) * Val(e.Sender.Text) & " 元"
                    e.Form.Controls("确定").Enabled = True
                End If
            End If
        End If
    End Sub

    Public Sub KeyPress_39563457(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    Public Sub Click_396e2c1c(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("销售明细").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_3a5cdbe1(ByVal e As Foxtable.ControlEventArgs)
        Dim TodayDate As Date = Date.Today
        Dim Account As String = e.Form.Controls("姓名").Text
        ' Trim strips any of the listed characters from both ends, not a fixed prefix. So "登录账号[:
        ' abc]" becomes "abc", and an account that itself begins or ends with one of them loses it
        ' too.
        Account = Account.Trim("登录账号[]: ".ToCharArray())
        Dim dr0 As Foxtable.DataRow
        Dim dr As Foxtable.DataRow
        GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & Replace(Account, "'", "''") & "'"
        GlobalProperties.DataTables("账户管理").Load(True)
        dr0 = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & Replace(Account, "'", "''") & "'", "", 0)
        ' Today's date is written into a #...# literal from its string form, so only today's loan
        ' records are loaded.
        GlobalProperties.DataTables("借货记录").LoadFilter = " [借货日期] = #" & TodayDate & "# "
        GlobalProperties.DataTables("借货记录").Load(True)
        dr = GlobalProperties.DataTables("借货记录").Find("[借货日期] = #" & TodayDate & "# ", "", 0)
        If dr Is Nothing Then
            MessageBox.Show("系统找不到今天的借货记录!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            ' The 销售明细 column of the account row acts as the permission flag. 借货 is disabled
            ' before the form opens.
            If dr0("销售明细") = True Then
                e.Form.Controls("借货").Enabled = False
                GlobalProperties.Forms("销售明细").Open(Integer.MaxValue, Integer.MaxValue)
            Else
                MessageBox.Show("对不起!您没有权限查询!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' FullPath split on "\" gives the owner name at level 0 and the category at level 1. Deeper
    ''' nodes leave the filter as it was.
    ''' </summary>
    Public Sub AfterSelectNode_3bc646e8(ByVal e As Foxtable.TreeViewEventArgs)
        Dim path As String = e.Node.FullPath
        Dim tempArray As String() = path.Split("\")
        Select Case e.Node.Level
            Case 0
                GlobalProperties.Tables("借货记录").Filter = "[业主姓名] = '" & Replace(tempArray(0), "'", "''") & "'"
            Case 1
                GlobalProperties.Tables("借货记录").Filter = "[业主姓名] = '" & Replace(tempArray(0), "'", "''") & "' And [产品类别] = '" & Replace(tempArray(1), "'", "''") & "'"
        End Select
        Dim table As Foxtable.Table = GlobalProperties.Tables("借货记录")
        ' Redraw stays off until the subtotals are rebuilt. The old groups are cleared so totals
        ' don't pile up on each selection.
        table.StopRedraw()
        table.SubtotalGroups.Clear()
        table.GroupAboveData = False
        table.TreeVisible = False
        table.SpillNode = True
        Dim group As Foxtable.SubtotalGroup = New Foxtable.SubtotalGroup
        group.Aggregate = Foxtable.AggregateEnum.Compose
        ' GroupOn "*" makes one grand total of 未还数量 and 小计, placed below the data.
        group.GroupOn = "*"
        group.TotalOn = "未还数量,小计"
        group.Caption = "总计:"
        table.SubtotalGroups.Add(group)
        table.Subtotal()

        table.ResumeRedraw()
        ' Scrolls to the last row, where the 总计 row sits.
        table.ShowCell(table.Rows.Count() - 1, 0)
    End Sub


End Module
