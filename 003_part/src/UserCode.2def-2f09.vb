Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Checks the logged-in account's 生成报表 permission, then exports whichever record table is
    ''' currently visible to an .xls file and opens it. The account is read from the main form's 姓名
    ''' label, and only that account's row is loaded before the flag is checked.
    ''' </summary>
    Public Sub Click_2defc72e(ByVal e As Foxtable.ControlEventArgs)
        Dim account As String
        account = Foxtable.GlobalProperties.Forms.Item("主界面").Controls("姓名").Text
        ' Trim treats the literal as a set of characters and strips any of them from both ends, so
        ' an account name that starts or ends with one of those characters loses it too.
        account = account.Trim("登录账号[]: ".ToCharArray())
        ' Doubling single quotes keeps an account name containing a quote from breaking the filter
        ' string.
        GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & account.Replace("'", "''") & "'"
        GlobalProperties.DataTables("账户管理").Load(True)
        Dim r As Foxtable.DataRow
        r = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & account.Replace("'", "''") & "'")
        ' A False 生成报表 flag stops the export before any table is looked at.
        If r("生成报表") = False Then
            MessageBox.Show("对不起!您没有生成报表的权限!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The branches are tested in order and only the first visible grid is exported, so if
        ' Table5 and Table1 were both visible only 库存统计 would be saved; if none is visible nothing
        ' happens.
        If e.Form.Controls("Table5").Visible = True Then '陈列架库存统计
            ' An empty grid gets a warning and no file is written or opened.
            If GlobalProperties.Tables("库存统计").Rows.Count = 0 Then
                MessageBox.Show("暂未查询到任何数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                ' Each export writes row numbers and keeps the grid's cell styles; the same two
                ' flags are set in every branch.
                Dim flags As New Foxtable.SaveExcelFlags
                flags.RowNumber = True
                flags.CellStyle = True
                ' The path is relative, so the file lands in the excel folder under the current
                ' working directory, with the sheet named after the table.
                Foxtable.GlobalProperties.Tables("库存统计").SaveExcel("excel\库存统计.xls", "库存统计", flags)
                ' Starting a process on the .xls path opens it in whatever program the system
                ' associates with that file type.
                Dim p As New Foxtable.Process
                p.File = "excel\库存统计.xls"
                p.Start()
            End If
        ElseIf e.Form.Controls("Table1").Visible = True Then '销售数据表
            If GlobalProperties.Tables("销售数据").Rows.Count = 0 Then
                MessageBox.Show("暂未查询到任何销售记录数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                Dim flags As New Foxtable.SaveExcelFlags
                flags.RowNumber = True
                flags.CellStyle = True
                ' The file is named 销售记录 although the table is 销售数据, so the file name and table
                ' name differ here.
                Foxtable.GlobalProperties.Tables("销售数据").SaveExcel("excel\销售记录.xls", "销售数据", flags)
                Dim p As New Foxtable.Process
                p.File = "excel\销售记录.xls"
                p.Start()
            End If
        ElseIf e.Form.Controls("Table2").Visible = True Then '入货记录
            If GlobalProperties.Tables("入库记录").Rows.Count = 0 Then
                MessageBox.Show("暂未查询到任何入货记录数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                Dim flags As New Foxtable.SaveExcelFlags
                flags.RowNumber = True
                flags.CellStyle = True
                ' Likewise the file is named 入货记录 while the table is 入库记录.
                Foxtable.GlobalProperties.Tables("入库记录").SaveExcel("excel\入货记录.xls", "入库记录", flags)
                Dim p As New Foxtable.Process
                p.File = "excel\入货记录.xls"
                p.Start()
            End If
        ElseIf e.Form.Controls("Table3").Visible = True Then
            If GlobalProperties.Tables("借货记录").Rows.Count = 0 Then
                MessageBox.Show("暂未查询到任何入货借录数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                Dim flags As New Foxtable.SaveExcelFlags
                flags.RowNumber = True
                flags.CellStyle = True
                Foxtable.GlobalProperties.Tables("借货记录").SaveExcel("excel\借货记录.xls", "借货记录", flags)
                Dim p As New Foxtable.Process
                p.File = "excel\借货记录.xls"
                p.Start()
            End If
        ElseIf e.Form.Controls("Table4").Visible = True Then
            If GlobalProperties.Tables("还货记录").Rows.Count = 0 Then
                MessageBox.Show("暂未查询到任何还货记录数据,不能生成报表!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                Dim flags As New Foxtable.SaveExcelFlags
                flags.RowNumber = True
                flags.CellStyle = True
                Foxtable.GlobalProperties.Tables("还货记录").SaveExcel("excel\还货记录.xls", "还货记录", flags)
                Dim p As New Foxtable.Process
                p.File = "excel\还货记录.xls"
                p.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the product category selected in TreeView1 after the user confirms it, then saves,
    ''' reloads every category and rebuilds the tree.
    ''' </summary>
    Public Sub Click_2e68a3b2(ByVal e As Foxtable.ControlEventArgs)
        Dim tv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim n As Foxtable.WinForm.TreeNode = tv.SelectedNode
        If n Is Nothing Then Exit Sub
        Dim a As Foxtable.DataRow
        Dim r As DialogResult
        ' The node's FullPath, which for a nested node includes its parents' names, is both shown
        ' in the prompt and matched against 类别名称.
        r = MessageBox.Show("确定要删除[ " & n.FullPath & " ]类别吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If r = DialogResult.OK Then
            ' This counts every row currently loaded in 库存统计, not just rows of this category, so
            ' any loaded stock row blocks the deletion.
            If GlobalProperties.Tables("库存统计").Rows.Count <> 0 Then
                MessageBox.Show("该[ " & n.FullPath & " ]类别存在着库存数据,系统不允许删除该类别!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
                Exit Sub
            Else
                ' Find searches the DataTable, and FindRow then maps that data row to its index in
                ' the grid; it returns a negative value when the row is not shown there, and in
                ' that case nothing is deleted.
                a = GlobalProperties.DataTables("产品类别").Find("[类别名称] ='" & n.FullPath.Replace("'", "''") & "'")
                If a Is Nothing Then
                Else
                    Dim am As Integer = GlobalProperties.Tables("产品类别").FindRow(a)
                    If am >= 0 Then
                        ' Moving Position first makes the found row Current, so Current.Delete
                        ' removes exactly that row.
                        GlobalProperties.Tables("产品类别").Position = am
                        GlobalProperties.Tables("产品类别").Current.Delete()
                    End If
                End If
                ' The save runs even when no row matched, and the table is then reloaded with an
                ' empty filter so the rebuilt tree lists every category.
                GlobalProperties.DataTables("产品类别").Save()
                Foxtable.GlobalProperties.DataTables("产品类别").LoadFilter = ""
                Foxtable.GlobalProperties.DataTables("产品类别").Load(True)
                e.Form.Controls("TreeView1").BuildTree("产品类别", "类别名称")
                MessageBox.Show("删除成功!")
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up the query form according to which main-form button is disabled: a disabled 销售 means
    ''' today's sales with the filters locked, a disabled 借货 means today's loans with the filters
    ''' open, and otherwise no sales are loaded and the range defaults to the current month.
    ''' </summary>
    Public Sub AfterLoad_2f02c07b(ByVal e As Foxtable.FormEventArgs)
        Dim cz As Foxtable.WinForm.Button = e.Form.Controls("查询")
        Dim rqa As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1") '开始时间
        Dim rqb As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        If GlobalProperties.Forms.Item("主界面").Controls("销售").Enabled = False Then '切换销售类型
            e.Form.Controls("ComboBox1").Value = "销售"
            e.Form.Controls("撤销销售").Visible = True
            e.Form.Controls("ComboBox1").Enabled = False
            e.Form.Controls("DateTimePicker1").Enabled = False
            e.Form.Controls("DateTimePicker2").Enabled = False
            rqa.Value = Date.Today
            rqb.Value = Date.Today
            ' The dates are set before the click so that the 查询 handler runs with today's range.
            cz.PerformClick()
        ElseIf GlobalProperties.Forms.Item("主界面").Controls("借货").Enabled = False Then
            e.Form.Controls("ComboBox1").Value = "借货"
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("ComboBox1").Enabled = True
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = True
            rqa.Value = Date.Today
            rqb.Value = Date.Today
            cz.PerformClick()
        Else
            ' Loading only rows whose id is null normally leaves the sales grid empty until the
            ' user runs a query.
            Foxtable.GlobalProperties.DataTables("销售数据").LoadFilter = "[id] Is NULL"
            Foxtable.GlobalProperties.DataTables("销售数据").Load(True)
            e.Form.Controls("ComboBox1").Value = "全部"
            e.Form.Controls("撤销销售").Visible = False
            e.Form.Controls("ComboBox1").Enabled = True
            e.Form.Controls("DateTimePicker1").Enabled = True
            e.Form.Controls("DateTimePicker2").Enabled = True
            Dim date1, date2 As DateTime
            Dim year, month As Integer
            date1 = Date.Today
            year = date1.Year
            month = date1.Month
            ' The start date is the 1st of the current month; on the 17th, for example, the range
            ' runs from the 1st through the 17th.
            date2 = New DateTime(year, month, 1)
            rqa.Value = date2
            rqb.Value = date1
        End If
    End Sub

    ''' <summary>
    ''' Saves either a new password or a new user name for the account selected in 账户管理. A disabled
    ''' 新用户名 box selects the password path.
    ''' </summary>
    Public Sub Click_2f09a72b(ByVal e As Foxtable.ControlEventArgs)
        Dim account As String
        account = GlobalProperties.Tables("账户管理").Current("用户账号")
        Dim img As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        If e.Form.Controls("新用户名").Enabled = False Then '选中修改密码
            Dim oldpwd As String
            Dim newpwd As String
            oldpwd = e.Form.Controls("原密码").Value
            newpwd = e.Form.Controls("新密码").Value
            If oldpwd = "" OrElse newpwd = "" Then
                img.Image = GlobalProperties.GetImage("Images\exclamation.png")
                e.Form.Controls("提示").Text = "请输入新密码,最多8位数字,且不能为空!"
                e.Form.Controls("成功").Text = ""
            ElseIf oldpwd <> newpwd Then
                img.Image = GlobalProperties.GetImage("Images\exclamation.png")
                e.Form.Controls("提示").Text = "两次密码输入不一致,请重新输入!"
                e.Form.Controls("成功").Text = ""
            Else
                Dim r As Foxtable.DataRow = Foxtable.GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & account.Replace("'", "''") & "' ")
                ' Only the MD5 hash of the new password is stored.
                r("用户密码") = Foxtable.EncryptFunction.MD5Encrypt(newpwd)
                Foxtable.GlobalProperties.DataTables("账户管理").Save()
                img.Image = GlobalProperties.GetImage("Images\5.png")
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("成功").Text = "密码修改成功,请牢记!"
                ' After a successful save the edit area is cleared and locked, and the tree and
                ' panel are enabled again so another account can be picked.
                e.Form.Controls("账号").Text = "未知"
                e.Form.Controls("原用户名").Text = "未知"
                e.Form.Controls("新用户名").Value = ""
                e.Form.Controls("原密码").Value = ""
                e.Form.Controls("新密码").Value = ""
                e.Form.Controls("GroupBox4").Enabled = False
                e.Form.Controls("GroupBox1").Enabled = True
                e.Form.Controls("提交").Enabled = False
                e.Form.Controls("取消").Enabled = False
                e.Form.Controls("TreeView1").Enabled = True
                e.Form.Controls("Panel1").Enabled = True
            End If
        ElseIf e.Form.Controls("新用户名").Value = "" Then
            img.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请输入新用户名,必须为中文且不能为空!"
            e.Form.Controls("成功").Text = ""
        Else
            Dim r As Foxtable.DataRow = Foxtable.GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & account.Replace("'", "''") & "' ")
            ' The new name is written to the row found by the current account, then saved straight
            ' away.
            r("用户姓名") = e.Form.Controls("新用户名").Value
            Foxtable.GlobalProperties.DataTables("账户管理").Save()
            img.Image = GlobalProperties.GetImage("Images\5.png")
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("成功").Text = "输入新用户名修改成功!"
            e.Form.Controls("账号").Text = "未知"
            e.Form.Controls("原用户名").Text = "未知"
            e.Form.Controls("新用户名").Value = ""
            e.Form.Controls("GroupBox4").Enabled = False
            e.Form.Controls("GroupBox1").Enabled = True
            e.Form.Controls("提交").Enabled = False
            e.Form.Controls("取消").Enabled = False
            e.Form.Controls("TreeView1").Enabled = True
            e.Form.Controls("Panel1").Enabled = True
        End If
    End Sub

End Module
