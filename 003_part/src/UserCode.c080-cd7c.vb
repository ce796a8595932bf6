Option Compare Text

Imports Foxtable

Partial Public Module UserCode


    ''' <summary>
    ''' Builds the expired-goods view. It loads the 库存统计 rows whose 有效期至 falls on or before today,
    ''' narrows them by the category, code and name boxes, then adds per-category subtotals and a
    ''' grand total. Each click rebuilds all of this from scratch.
    ''' </summary>
    Public Sub Click_c080f41f(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-<已过期商品统计> ]☆☆☆"

        Dim myDate As Date = Date.Today()
        ' The comparison is <=, so goods expiring today count as expired. The date is placed
        ' between # signs as a date literal in the load filter.
        GlobalProperties.DataTables("库存统计").LoadFilter = " [有效期至] <= #" & myDate & "# "
        GlobalProperties.DataTables("库存统计").Load(True)

        ' The argument alternates column name and width. Columns not listed are hidden.
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|入库数量|60|销售数量|60|剩余数量|60|可用数量|60|未还数量|82")
        Dim comboBox = e.Form.Controls("ComboBox1")
        Dim cmbFilter As String
        ' Each box with a value adds one clause. For example, category A and code 12 give "产品类别 =
        ' 'A' And 产品编号 like '%12%' ". Single quotes are doubled so that text containing an
        ' apostrophe keeps the filter valid.
        If comboBox.Value IsNot Nothing Then
            cmbFilter = "产品类别 = '" & Replace(comboBox.Value, "'", "''") & "'"
        End If
        comboBox = Nothing
        Dim codeBox = e.Form.Controls("TextBox1")
        If codeBox.Value IsNot Nothing Then
            ' " And " is inserted only when an earlier clause already exists, so the filter never
            ' starts with a joiner.
            If cmbFilter > "" Then
                cmbFilter += " And "
            End If
            ' The like pattern with % on both sides matches the code anywhere in the value, not
            ' just as a prefix.
            cmbFilter = cmbFilter & "产品编号 like '%" & Replace(codeBox.Value, "'", "''") & "%' "
        End If
        codeBox = Nothing
        Dim nameBox = e.Form.Controls("TextBox2")
        If nameBox.Value IsNot Nothing Then
            If cmbFilter > "" Then
                cmbFilter += " And "
            End If
            cmbFilter = cmbFilter & "产品名称 like '%" & Replace(nameBox.Value, "'", "''") & "%' "
        End If
        nameBox = Nothing
        ' An empty filter clears any earlier one, so the table shows every loaded row.
        If cmbFilter > "" Then
            GlobalProperties.Tables("库存统计").Filter = cmbFilter
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If

        Dim Table As Table = GlobalProperties.Tables("库存统计")
        ' Redraw is stopped while the groups are rebuilt and resumed after Subtotal. Existing
        ' groups are cleared first, so repeated clicks do not stack duplicate subtotal rows.
        Table.StopRedraw()
        Table.SubtotalGroups.Clear()
        ' With GroupAboveData set to False, subtotal rows come after their data rows, so the grand
        ' total ends up last.
        Table.GroupAboveData = False
        Table.TreeVisible = False
        Table.SpillNode = True

        ' In the caption, {0} is replaced by the category value, for example "饮料 小计:". Only the
        ' listed quantity columns are summed.
        Dim g As New SubtotalGroup()
        g.Aggregate = AggregateEnum.Sum
        g.GroupOn = "产品类别"
        g.TotalOn = "入库数量,销售数量,剩余数量,可用数量,未还数量"
        g.Caption = "{0} 小计:"
        Table.SubtotalGroups.Add(g)

        g = New SubtotalGroup()
        g.Aggregate = AggregateEnum.Sum
        ' GroupOn "*" treats all rows as one group, which gives the grand total.
        g.GroupOn = "*"
        g.TotalOn = "入库数量,销售数量,剩余数量,可用数量,未还数量"
        g.Caption = "总计:"
        Table.SubtotalGroups.Add(g)

        Table.Subtotal()

        Table.ResumeRedraw()
        ' Scrolls to the last row, which is the grand total row.
        Table.ShowCell(Table.Rows.Count - 1, 0)

    End Sub


    '修改类别信息
    Public Sub Click_c27a7534(ByVal e As Foxtable.ControlEventArgs)

        ' Switches the category form into modify mode for the selected tree node. If nothing is
        ' selected, it does nothing.
        Dim TreeView As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")

        '获得选中的节点
        Dim node As Foxtable.WinForm.TreeNode = TreeView.SelectedNode
        If node Is Nothing Then Exit Sub

        e.Form.Controls("Label4").Text = "*************** [ 修改产品类别 ] ***************"
        e.Form.Controls("增加").Visible = False
        e.Form.Controls("修改信息").Visible = True
        ' The node's FullPath serves as the category name, both in the box and in the lookup
        ' below.
        e.Form.Controls("产品类别").Value = node.FullPath
        ' Find searches only the 产品类别 rows already loaded. The row it returns supplies the
        ' discount shown further down.
        Dim sadr As Foxtable.DataRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] ='" & Replace(node.FullPath, "'", "''") & "'")

        ' If the 库存统计 table shows any rows, the category name box is locked, so only the discount
        ' can be edited.
        If GlobalProperties.Tables("库存统计").Rows.Count <> 0 Then
            e.Form.Controls("产品类别").Enabled = False
        Else
            e.Form.Controls("产品类别").Enabled = True
        End If

        e.Form.Controls("折扣").Value = sadr("折扣")

    End Sub

    '借销存统计
    Public Sub Click_c5cc6802(ByVal e As Foxtable.ControlEventArgs)
        ' Works the same way as the expired-goods view, but loads all rows with a non-negative id
        ' and totals the lent, outstanding and expired columns.
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-<借销存统计> ]☆☆☆"

        ' The filter id >= 0 loads every stock row that has a non-negative id, with no date limit.
        GlobalProperties.DataTables("库存统计").LoadFilter = " [id] >= 0"
        GlobalProperties.DataTables("库存统计").Load(True)

        ' Same name|width pairs as above; this list ends with a trailing separator.
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|200|入库数量|60|销售数量|60|借出数量|60|未还数量|60|过期数量|60|可用数量|60|")

        Dim comboBox = e.Form.Controls("ComboBox1")
        Dim cmbFilter As String
        If comboBox.Value IsNot Nothing Then
            cmbFilter = "产品类别 = '" & Replace(comboBox.Value, "'", "''") & "'"
        End If
        comboBox = Nothing
        Dim codeBox = e.Form.Controls("TextBox1")
        If codeBox.Value IsNot Nothing Then
            If cmbFilter > "" Then
                cmbFilter += " And "
            End If
            cmbFilter = cmbFilter & "产品编号 like '%" & Replace(codeBox.Value, "'", "''") & "%' "
        End If
        codeBox = Nothing
        Dim nameBox = e.Form.Controls("TextBox2")
        If nameBox.Value IsNot Nothing Then
            If cmbFilter > "" Then
                cmbFilter += " And "
            End If
            cmbFilter = cmbFilter & "产品名称 like '%" & Replace(nameBox.Value, "'", "''") & "%' "
        End If
        nameBox = Nothing
        If cmbFilter > "" Then
            GlobalProperties.Tables("库存统计").Filter = cmbFilter
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If

        Dim Table As Table = GlobalProperties.Tables("库存统计")
        Table.StopRedraw()
        Table.SubtotalGroups.Clear()
        Table.GroupAboveData = False
        Table.TreeVisible = False
        Table.SpillNode = True

        Dim g As New SubtotalGroup()
        g.Aggregate = AggregateEnum.Sum
        g.GroupOn = "产品类别"
        g.TotalOn = "入库数量,销售数量,借出数量,未还数量,过期数量,可用数量"
        g.Caption = "{0} 小计:"
        Table.SubtotalGroups.Add(g)

        g = New SubtotalGroup()
        g.Aggregate = AggregateEnum.Sum
        g.GroupOn = "*"
        g.TotalOn = "入库数量,销售数量,借出数量,未还数量,过期数量,可用数量"
        g.Caption = "总计:"
        Table.SubtotalGroups.Add(g)

        Table.Subtotal()

        Table.ResumeRedraw()
        Table.ShowCell(Table.Rows.Count - 1, 0)
    End Sub

    '判断是否为促销
    Public Sub Click_c73b7483(ByVal e As Foxtable.ControlEventArgs)
        ' Toggles the promotion for a product. If the current stock row is on promotion,
        ' confirming clears the flag and the promotional price in both the 入库记录 and 库存统计 rows.
        ' Otherwise the form is prepared so the user can enter a promotional price.
        If GlobalProperties.Tables("库存统计").Current("促销") = True Then
            Dim strr As System.Windows.Forms.DialogResult
            strr = MessageBox.Show("该产品为 【促销商品】,是否要[ 撤销 ]该产品的促销活动?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If strr = System.Windows.Forms.DialogResult.OK Then
                ' The product code links the two tables. Each Find returns the first loaded row
                ' with that code.
                Dim cm As String = GlobalProperties.Tables("库存统计").Current("产品编号")

                Dim arow As Foxtable.DataRow
                arow = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & cm & "' ")
                arow("促销") = False
                arow("促销单价") = ""

                Dim adr As Foxtable.DataRow
                adr = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & cm & "' ")
                adr("促销") = False
                adr("促销单价") = ""

                ' A single Save writes both the intake row and the stock row.
                GlobalProperties.DataTables.Save()

                Dim PictureBox16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
                PictureBox16.Image = GlobalProperties.GetImage("Images\Clear Green Button.png")
                e.Form.Controls("信息提示").Text = "撤销促销 成功!"
                e.Form.Controls("PictureBox17").Visible = False
            End If
        Else
            Dim strr As System.Windows.Forms.DialogResult
            strr = MessageBox.Show("确定要为该产品添加促销价吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If strr = System.Windows.Forms.DialogResult.OK Then

                ' This branch reads the current 入库记录 row, not the 库存统计 row tested above. The
                ' product fields are copied into the form and locked.
                Dim RadioButton1 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton1")

                e.Form.Controls("TextBox1").Value = GlobalProperties.Tables("入库记录").Current("产品编号")
                e.Form.Controls("TextBox1").Enabled = False

                e.Form.Controls("TextBox2").Value = GlobalProperties.Tables("入库记录").Current("产品名称")
                e.Form.Controls("TextBox2").Enabled = False

                e.Form.Controls("TextBox3").Value = GlobalProperties.Tables("入库记录").Current("来源")
                e.Form.Controls("TextBox3").Enabled = False

                e.Form.Controls("TextBox4").Value = GlobalProperties.Tables("入库记录").Current("净重")
                e.Form.Controls("TextBox4").Enabled = False

                e.Form.Controls("TextBox5").Value = GlobalProperties.Tables("入库记录").Current("RP使用")
                e.Form.Controls("TextBox5").Enabled = False

                e.Form.Controls("ComboBox1").Value = GlobalProperties.Tables("入库记录").Current("产品类别")
                e.Form.Controls("ComboBox1").Enabled = False

                e.Form.Controls("TextBox6").Value = GlobalProperties.Tables("入库记录").Current("销售单价")
                e.Form.Controls("TextBox6").Enabled = False

                e.Form.Controls("PictureBox17").Enabled = True
                RadioButton1.Checked = True

                ' TextBox7 is cleared and left enabled; it is the only input for the promotional
                ' price.
                e.Form.Controls("TextBox7").Value = ""
                e.Form.Controls("TextBox7").Enabled = True

                e.Form.Controls("数量").Value = GlobalProperties.Tables("入库记录").Current("入库数量")
                e.Form.Controls("数量").Enabled = False

                e.Form.Controls("DateTimePicker1").Value = GlobalProperties.Tables("入库记录").Current("到期日期")
                e.Form.Controls("DateTimePicker1").Enabled = False

                ' Button9 replaces Button1 and Panel1 is disabled, so the next action goes through
                ' the promotion path.
                e.Form.Controls("Button1").Visible = False
                e.Form.Controls("Button9").Visible = True
                e.Form.Controls("Panel1").Enabled = False

                Dim PictureBox16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
                PictureBox16.Image = GlobalProperties.GetImage("Images\Discussion.png")
                e.Form.Controls("信息提示").Text = "请在上面填写该产品的促销价格!"
                e.Form.Controls("PictureBox17").Visible = True

            End If
        End If
    End Sub

    '关闭窗体！
    Public Sub Click_c75b70e4(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Typing clears the hint icon and message left by an earlier action.
    ''' </summary>
    Public Sub TextChanged_ca97607b(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox16 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        PictureBox16.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""
    End Sub

    ''' <summary>
    ''' Entering the box shows the focus icon; leaving it restores the default icon.
    ''' </summary>
    Public Sub Enter_ca97607b(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox11 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox11")
        PictureBox11.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub

    Public Sub Leave_ca97607b(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox11 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox11")
        PictureBox11.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub


    Public Sub Click_cafe45d1(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("货品入库").Open()
    End Sub

    ''' <summary>
    ''' Resets the selected account's password. The account id is read only when a current row
    ''' exists.
    ''' </summary>
    Public Sub Click_cc194f2b(ByVal e As Foxtable.ControlEventArgs)
        Dim username As String
        If GlobalProperties.Tables("账户管理").Current IsNot Nothing Then username = GlobalProperties.Tables("账户管理").Current("用户账号")
        Dim PictureBox13 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox13")
        Dim strr As System.Windows.Forms.DialogResult
        ' This checks whether the table has any rows, not whether a row is selected.
        If GlobalProperties.Tables("账户管理").Rows.Count = 0 Then
            PictureBox13.Image = GlobalProperties.GetImage("Images\exclamation.png")
            e.Form.Controls("提示").Text = "请先选择要重置密码的用户!"
            e.Form.Controls("成功").Text = ""
        Else
            strr = MessageBox.Show("确定要为[ " & username & " ] 用户重置密码吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If strr = System.Windows.Forms.DialogResult.OK Then
                ' Only the chosen account is loaded. Find then picks it from the freshly loaded
                ' rows.
                GlobalProperties.DataTables("账户管理").LoadFilter = "[用户账号] = '" & Replace(username, "'", "''") & "'"
                GlobalProperties.DataTables("账户管理").Load(True)

                Dim arow As Foxtable.DataRow
                arow = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" & Replace(username, "'", "''") & "' ")
                ' Stores the MD5 hash of a fixed default password, the same text the message below
                ' reports. Only 账户管理 is saved.
                arow("用户密码") = Foxtable.EncryptFunction.MD5Encrypt("123456")
                GlobalProperties.DataTables("账户管理").Save()

                PictureBox13.Image = GlobalProperties.GetImage("Images\5.png")
                e.Form.Controls("提示").Text = "已为用户[ " & username & " ]的登陆密码重置为 123456 !"
                e.Form.Controls("成功").Text = ""

            End If
        End If
    End Sub

    Public Sub Click_cc3992ce(ByVal e As Foxtable.ControlEventArgs)
        ' Moves the 借货记录 selection to the next row.
        GlobalProperties.Tables("借货记录").Position += 1
    End Sub


    ''' <summary>
    ''' Entering this control re-enables TextBox7 and shows the focus icon.
    ''' </summary>
    Public Sub Enter_cd7c1886(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("TextBox7").Enabled = True
        Dim PictureBox10 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox10")
        PictureBox10.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub


End Module
