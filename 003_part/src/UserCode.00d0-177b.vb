Option Compare Text
Imports System
Imports System.Drawing
Imports System.Data
Imports Foxtable
Imports Foxtable.Events
Imports Foxtable.Printing
Imports Foxtable.WinForm
Imports System.Windows.Forms

Partial Public Module UserCode

    '窗体数字
    Public Sub KeyPress_00d0bab6(ByVal e As Foxtable.ControlKeyPressEventArgs)
        ' Digits and control keys such as Backspace pass the outer test. A typed "." falls into
        ' the empty branch and is let through as well. Every other key is cancelled, so it never
        ' reaches the box.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            If e.KeyChar = "." Then
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    '登陆窗退出
    Public Sub Click_00d95f50(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    '库存查询-主界面
    Public Sub Click_041a8ae7(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("库存查询").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    '扫描条形码
    Public Sub KeyPress_0438309b(ByVal e As Foxtable.ControlKeyPressEventArgs)
        ' Only digits and control keys are accepted here. Unlike the handler above, "." is
        ' cancelled too.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub

    '查询
    Public Sub Click_043d1bfb(ByVal e As Foxtable.ControlEventArgs)
        Dim bar As String = e.Form.Controls("产品编号").Value

        ' PictureBox17 is hidden on every click, before any branch runs.
        e.Form.Controls("PictureBox17").Visible = False
        ' An empty code stops here with a warning image and text, and nothing is loaded.
        If bar = "" Then

            Dim img As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            img.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入要查询的产品编码,不能留空!"
        Else
            ' Quotes are doubled so that a code containing ' stays inside the literal. Load(True)
            ' then reloads only this product's receiving entries.
            GlobalProperties.DataTables("入库记录").LoadFilter = " [产品编号] = '" & Replace(bar, "'", "''") & "'"
            GlobalProperties.DataTables("入库记录").Load(True)

            ' Whether the product exists is decided by its receiving records. If no entry is
            ' found, the product is treated as unknown, even if stock data for it exists.
            Dim row As Foxtable.DataRow = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & Replace(bar, "'", "''") & "' ", "", 0)
            If row Is Nothing Then

                Dim img As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
                img.Image = GlobalProperties.GetImage("Images\32 (48).png")
                e.Form.Controls("信息提示").Text = "数据库中不存在该编码的商品,请查证后再查!"
                ' Panel1 is disabled on a miss, so its controls cannot act on a product that was
                ' not found.
                e.Form.Controls("Panel1").Enabled = False

            Else
                ' Stock data is loaded only after the code is confirmed in the receiving records.
                ' Clearing the grid Filter lets every loaded row show, which after this load means
                ' only this product.
                GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & Replace(bar, "'", "''") & "'"
                GlobalProperties.DataTables("库存统计").Load(True)
                GlobalProperties.Tables("库存统计").Filter = ""


                e.Form.Controls("Panel1").Enabled = True


            End If

        End If
    End Sub


    '账号登陆
    Public Sub Click_08070878(ByVal e As Foxtable.ControlEventArgs)
        Dim uid As String = e.Form.Controls("账号1").Value
        Dim pwd As String = e.Form.Controls("密码1").Value

        ' In VB a String compared with Nothing is also equal when it is "", so an empty box is
        ' caught here too.
        If uid = Nothing Then
            Windows.Forms.MessageBox.Show("请输入您的登录账号!", "错误提示!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
            e.Cancel = True
        ElseIf pwd = Nothing Then
            Windows.Forms.MessageBox.Show("请输入您的登录密码!", "错误提示!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
            e.Cancel = True
        Else
            ' Only this account's row is reloaded, so the password and status flags checked below
            ' are the stored values.
            GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & Replace(uid, "'", "''") & "'"
            GlobalProperties.DataTables("账户管理").Load(True)

            Dim row As Foxtable.DataRow = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & Replace(uid, "'", "''") & "'", "", 0)
            ' An unknown account gets the same message as a wrong password.
            If row Is Nothing Then
                Windows.Forms.MessageBox.Show("登陆账号和密码不一致!", "错误提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
                e.Cancel = True
            Else
                ' The stored value is compared with EncryptFunction.MD5Encrypt of the typed text,
                ' so the column must hold that function's output for this password.
                If row("用户密码") <> EncryptFunction.MD5Encrypt(pwd) Then
                    Windows.Forms.MessageBox.Show("登陆账号和密码不一致!", "错误提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
                    e.Cancel = True
                Else
                    ' The checks run in a fixed order: password, then already-logged-in, then
                    ' locked. So a locked account that is marked as logged in gets the logged-in
                    ' message.
                    If row("用户状态") = True Then
                        Windows.Forms.MessageBox.Show("该账号已经登陆,不能重复登陆!", "错误提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
                        e.Cancel = True
                    Else

                        If row("账号状态") = False Then
                            Windows.Forms.MessageBox.Show("该账号已经被锁定,禁止登录!", "错误提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
                            e.Cancel = True
                        Else
                            ' The logged-in flag is set and saved before the main form opens. The
                            ' repeat-login check reads this flag on the next attempt.
                            row("用户状态") = True
                            GlobalProperties.DataTables.Save()
                            ' The base form is hidden and the login form closed before the main
                            ' form opens.
                            e.Form.BaseForm.Hide()
                            e.Form.Close()
                            GlobalProperties.Forms("主界面").Open(Int32.MaxValue, Int32.MaxValue)
                        End If
                    End If

                End If

            End If

        End If

    End Sub

    '修改密码
    Public Sub Click_0cc496cb(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    '删除销售记录
    Public Sub Click_0e14e142(ByVal e As Foxtable.ControlEventArgs)
        ' This checks the grid, so Current below has a row to read whenever this branch is passed.
        If GlobalProperties.Tables("销售数据").Rows.Count = 0 Then
            e.Form.Controls("错误提示").Text = "你尚未选择要删除/撤销的销售记录"
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = True
        Else
            Dim dlgResult As Windows.Forms.DialogResult
            dlgResult = Windows.Forms.MessageBox.Show("确定要删除该条销售记录吗?", "确认提示", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question)


            If dlgResult = Windows.Forms.DialogResult.OK Then
                Dim productCode As String
                ' The product and quantity are taken from the grid's current sale, so that row
                ' decides which stock record is adjusted.
                productCode = GlobalProperties.Tables("销售数据").Current("产品编号")

                Dim stockRow As Foxtable.DataRow
                GlobalProperties.DataTables("库存统计").LoadFilter = "[产品编号] = '" & productCode & "'"
                GlobalProperties.DataTables("库存统计").Load(True)
                stockRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & productCode & "' ", "", 0)

                Dim num As Integer
                num = GlobalProperties.Tables("销售数据").Current("数量")
                ' Removing a sale gives its quantity back. Example: sold 10, remaining 5,
                ' available 5 and a sale of 3 becomes sold 7, remaining 8, available 8.
                stockRow("销售数量") = stockRow("销售数量") - num
                stockRow("剩余数量") = stockRow("剩余数量") + num
                stockRow("可用数量") = stockRow("可用数量") + num


                ' The sale is deleted after the stock row is changed. One DataTables.Save writes
                ' both the stock change and the deletion.
                GlobalProperties.Tables("销售数据").Current.Delete()
                GlobalProperties.DataTables.Save()





                ' All product fields go back to "未知" and the entry boxes are emptied, so no
                ' figures from the deleted sale stay on screen.
                e.Form.Controls("产品编号").Value = ""
                e.Form.Controls("数量").Enabled = False
                e.Form.Controls("产品名称").Text = "未知"
                e.Form.Controls("RP使用").Text = "未知"
                e.Form.Controls("来源").Text = "未知"
                e.Form.Controls("销售单价").Text = "未知"
                e.Form.Controls("折后单价").Text = "未知"
                e.Form.Controls("运输补贴").Text = "未知"
                e.Form.Controls("净重").Text = "未知"
                e.Form.Controls("出售数量").Text = "未知"
                e.Form.Controls("库存数量").Text = "未知"
                e.Form.Controls("总金额").Text = "未知"
                e.Form.Controls("已优惠").Text = "未知"
                e.Form.Controls("数量").value = ""
                e.Form.Controls("收到现金").value = ""
                e.Form.Controls("错误提示").Text = "( 撤销/删除 )销售数据成功"

                e.Form.Controls("提示").Text = ""
                e.Form.Controls("产品提示").Text = ""

                e.Form.Controls("PictureBox20").Visible = False
            End If
        End If
    End Sub

    Public Sub Click_122005da(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("还货").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' Any edit clears the hint image (an empty path) and the hint text.
    ''' </summary>
    Public Sub TextChanged_13d6ce0b(ByVal e As Foxtable.ControlEventArgs)
        Dim img As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        img.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    '仓位
    Public Sub Enter_13d6ce0b(ByVal e As Foxtable.ControlEventArgs)
        ' Entering the box swaps in one PictureBox15 image, and leaving it swaps in another.
        Dim img As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox15")
        img.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub


    Public Sub Leave_13d6ce0b(ByVal e As Foxtable.ControlEventArgs)
        Dim img As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox15")
        img.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub

    ''' <summary>
    ''' Only digits and control keys are accepted; "." is cancelled.
    ''' </summary>
    Public Sub KeyPress_13d6ce0b(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Cancel = True
        End If
    End Sub
    '删除退出
    Public Sub Click_14de80c1(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    '修改按钮
    Public Sub Click_150f3812(ByVal e As Foxtable.ControlEventArgs)
        Dim categoryName As String
        categoryName = e.Form.Controls("产品类别").Value

        Dim existingRow As Foxtable.DataRow
        Dim categoryRow As Foxtable.DataRow

        Dim Tree As Foxtable.WinForm.TreeView
        Tree = e.Form.Controls("TreeView1")

        Dim node As Foxtable.WinForm.TreeNode
        node = Tree.SelectedNode


        ' Validation runs in order: name, then empty discount, then range. A discount of 0.85
        ' passes, while 0 or 1 is refused.
        If categoryName = "" Then
            Windows.Forms.MessageBox.Show("请输入类别名称,不能留空!", "警告", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            e.Cancel = True
        ElseIf e.Form.Controls("折扣").Value = "" Then
            Windows.Forms.MessageBox.Show("请输入类别折扣,不能留空!", "警告", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            e.Cancel = True
        ElseIf e.Form.Controls("折扣").Value <= 0 OrElse e.Form.Controls("折扣").Value >= 1 Then
            Windows.Forms.MessageBox.Show("类别折扣必须大于 0 小于 1 ", "警告", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            e.Cancel = True
        Else
            ' The selected node's FullPath holds the current category name. A different name means
            ' a rename, which is first checked against existing names.
            If categoryName <> node.FullPath Then
                existingRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] = '" & Replace(categoryName, "'", "''") & "' ", "", 0)

                If Not existingRow Is Nothing Then
                    Windows.Forms.MessageBox.Show("系统中已存在[ " & categoryName & " ]的类别名称,不能重复!", "警告", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                    e.Cancel = True
                Else


                    ' The row to change is found by the old name from the tree, not the new one.
                    categoryRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] ='" & Replace(node.FullPath, "'", "''") & "'", "", 0)

                    categoryRow("类别名称") = categoryName
                    categoryRow("折扣") = e.Form.Controls("折扣").Value
                    ' After saving, the whole table is reloaded with an empty LoadFilter and the
                    ' tree is rebuilt, so the new name appears in it.
                    GlobalProperties.DataTables("产品类别").Save()
                    GlobalProperties.DataTables("产品类别").LoadFilter = ""
                    GlobalProperties.DataTables("产品类别").Load(True)
                    e.Form.Controls("TreeView1").BuildTree("产品类别", "类别名称")
                    Windows.Forms.MessageBox.Show("修改产品类别信息成功!")
                    e.Cancel = True
                    ' The form returns to add mode: the name box is enabled and emptied, 增加 is
                    ' shown and 修改信息 is hidden.
                    e.Form.Controls("Label4").Text = "*************** [ 添加产品类别 ] ***************"
                    e.Form.Controls("产品类别").Enabled = True
                    e.Form.Controls("产品类别").Value = ""
                    e.Form.Controls("折扣").Value = ""
                    e.Form.Controls("增加").Visible = True
                    e.Form.Controls("修改信息").Visible = False

                End If
            Else

                ' With the name unchanged, only the discount is written, and no duplicate check is
                ' needed.
                categoryRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] ='" & Replace(node.FullPath, "'", "''") & "'", "", 0)

                categoryRow("折扣") = e.Form.Controls("折扣").Value
                GlobalProperties.DataTables("产品类别").Save()
                GlobalProperties.DataTables("产品类别").LoadFilter = ""
                GlobalProperties.DataTables("产品类别").Load(True)
                e.Form.Controls("TreeView1").BuildTree("产品类别", "类别名称")
                Windows.Forms.MessageBox.Show("修改产品类别信息成功!")
                e.Cancel = True
                e.Form.Controls("Label4").Text = "*************** [ 添加产品类别 ] ***************"
                e.Form.Controls("产品类别").Enabled = True
                e.Form.Controls("产品类别").Value = ""
                e.Form.Controls("折扣").Value = ""
                e.Form.Controls("增加").Visible = True
                e.Form.Controls("修改信息").Visible = False


            End If
        End If


    End Sub

    Public Sub Click_177ba9dd(ByVal e As Foxtable.ControlEventArgs)

        Dim bar As String
        Dim owner As String
        Dim field As String
        Dim Tgroup As Foxtable.SubtotalGroup
        Dim Ttable As Foxtable.Table
        owner = e.Form.Controls("业主姓名").Value
        bar = e.Form.Controls("编号").Value
        field = e.Form.Controls("ComboBox1").Value
        ' With both boxes empty, the rows shown are those with some quantity not yet returned.
        ' [id] >= 0 by itself excludes no row.
        If owner = "" AndAlso bar = "" Then
            GlobalProperties.Tables("借货记录").Filter = "[id] >= 0 And [未还数量] <> 0 "
        ElseIf owner = "" AndAlso field = "产品编号" Then
            GlobalProperties.Tables("借货记录").Filter = "[产品编号] like '%" & Replace(bar, "'", "''") & "%' "
        ElseIf owner = "" AndAlso field = "产品名称" Then
            GlobalProperties.Tables("借货记录").Filter = "[产品名称] like '%" & Replace(bar, "'", "''") & "%' "
        ElseIf owner <> "" AndAlso field = "产品编号" Then
            ' With an owner, the name must match exactly, while the code or product name still
            ' matches partly.
            GlobalProperties.Tables("借货记录").Filter = "[业主姓名] = '" & Replace(owner, "'", "''") & "' And [产品编号] like '%" & Replace(bar, "'", "''") & "%' "
        ElseIf owner <> "" AndAlso field = "产品名称" Then
            GlobalProperties.Tables("借货记录").Filter = "[业主姓名] = '" & Replace(owner, "'", "''") & "' And [产品名称] like '%" & Replace(bar, "'", "''") & "%' "
        End If
        Ttable = GlobalProperties.Tables("借货记录")
        ' Redraw stays off while the groups are rebuilt, and ResumeRedraw below must always
        ' follow.
        Ttable.StopRedraw()
        Ttable.SubtotalGroups.Clear()
        Ttable.GroupAboveData = False
        Ttable.TreeVisible = False
        Ttable.SpillNode = True
        ' A single "*" group adds one grand-total row summing 未还数量 and 小计 over the filtered rows.
        Tgroup = New SubtotalGroup
        Tgroup.Aggregate = AggregateEnum.Sum
        Tgroup.GroupOn = "*"
        Tgroup.TotalOn = "未还数量,小计"
        Tgroup.Caption = "总计:"
        Ttable.SubtotalGroups.Add(Tgroup)
        Ttable.Subtotal(False)
        Ttable.ResumeRedraw()
        ' Rows.Count(True) includes the total row, so this scrolls to the grand total.
        Ttable.ShowCell(Ttable.Rows.Count(True) - 1, 0)

    End Sub
End Module
