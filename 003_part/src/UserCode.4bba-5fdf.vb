' Event handlers for several forms of an inventory project: keystroke filters for two input boxes,
' buttons that open, close or exit, an account tree that filters the account table and resets its
' editing controls, a query button that rebuilds sum subtotals on one of five tables, and a form
' loader that fills a category list and tree. The handlers keep no shared variables; they reach
' each other only through forms, controls and tables looked up by their string names. Option
' Compare Text makes the string tests on 类别 case-insensitive.
Option Compare Text

Imports Foxtable
Imports Foxtable.Controls

Partial Public Module UserCode

    ''' <summary>
    ''' Filters keystrokes in the repeat-password box: punctuation and symbols are refused,
    ''' lowercase letters are turned into uppercase, and all other keys (digits, uppercase letters,
    ''' Backspace) pass unchanged.
    ''' </summary>
    Sub KeyPress_4bba0211(ByVal e As Foxtable.ControlKeyPressEventArgs) '图标 -> 重复密码 -> 敲击键盘

        If Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) Then
            e.Cancel = True
            Return
        End If
        '定义只有英文才可以输入
        '定义字母自动大写
        If Char.IsLower(e.KeyChar) Then
            ' The typed key is cancelled and its uppercase form is written at the caret instead,
            ' so typing "a" inserts "A"; assigning SelectedText also replaces any text that was
            ' selected.
            e.Cancel = True
            e.Sender.SelectedText = e.KeyChar.ToUpper()
            Return
        End If


    End Sub


    Sub Click_4c7c3db3(ByVal e As Foxtable.ControlEventArgs) '返回主界面 -> 按钮 -> 被单击

        ' The main form's summary control is switched back on before this form closes.
        Forms("主界面").Controls("当天数据汇总").Enabled = True

        e.Form.Close()

    End Sub


    Sub Click_52d58a2b(ByVal e As Foxtable.ControlEventArgs) '退出 -> 按钮 -> 被单击

        Dim result As DialogResult
        ' Only OK goes on; Cancel or dismissing the dialog leaves the project running.
        result = MessageBox.Show("确定要退出吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = DialogResult.OK Then

            e.Form.Close()

            ' The current form is closed first, then the whole project is ended.
            Syscmd.Project.Exit()

        End If


    End Sub


    Sub AfterSelectNode_53acdc1f(ByVal e As Foxtable.TreeViewEventArgs) '账户管理 -> 账户树 -> 节点选定后

        Dim picture As Foxtable.WinForm.PictureBox

        Dim fullpath As String = e.Node.FullPath
        ' FullPath joins node texts with a backslash, so for a path "abc\def" the root text "abc"
        ' lands in a(0).
        Dim a() As String = fullpath.Split("\"c)

        Select Case e.Node.Level
            Case 0
                ' Only root-level nodes change the filter; picking a deeper node keeps the
                ' previous filter. Single quotes are doubled so an account like ab'c becomes
                ' 'ab''c' and does not end the filter literal early.
                Tables("账户管理").Filter = "[用户账号] = '" & Replace(a(0), "'", "''") & "'"
        End Select

        picture = e.Form.Controls("PictureBox13")
        picture.Image = GetImage("")

        ' All four inputs are enabled and emptied, and the messages cleared, so the form is ready
        ' for a new account; the button swap below puts it into add mode rather than edit mode.
        e.Form.Controls("登录账号").Enabled = True '是否修改
        e.Form.Controls("用户名称").Enabled = True '是否修改
        e.Form.Controls("登录密码").Enabled = True '是否修改
        e.Form.Controls("重复密码").Enabled = True '是否修改

        e.Form.Controls("登录账号").Value = ""
        e.Form.Controls("用户名称").Value = ""
        e.Form.Controls("登录密码").Value = ""
        e.Form.Controls("重复密码").Value = ""
        e.Form.Controls("提示").Text = ""
        e.Form.Controls("成功").Text = ""

        '让按钮增加可见
        e.Form.Controls("增加").Visible = True
        '让按钮修改不可见
        e.Form.Controls("修改").Visible = False


    End Sub


    Sub Click_55b832d2(ByVal e As Foxtable.ControlEventArgs) '图标 -> 商品管理 -> 被单击

        ' Opens the 商品管理 form.
        Forms("商品管理").Open()

    End Sub


    Sub Click_56122221(ByVal e As Foxtable.ControlEventArgs) '库存统计 -> 查询 -> 被单击

        Dim Table_库存统计 As Table = Tables("库存统计")
        Dim Table_销售数据 As Table = Tables("销售数据")
        Dim Table_入库记录 As Table = Tables("入库记录")
        Dim Table_借货记录 As Table = Tables("借货记录")
        Dim Table_还货记录 As Table = Tables("还货记录")

        ' The combo value picks which table gets subtotals; a value other than the five tested
        ' below matches no branch and the click does nothing.
        Dim 类别 As String = e.Form.Controls("ComboBox1").Value

        Dim SubtotalGroup1 As SubtotalGroup
        Dim SubtotalGroup2 As SubtotalGroup
        Dim SubtotalGroup3 As SubtotalGroup
        Dim SubtotalGroup4 As SubtotalGroup
        Dim SubtotalGroup5 As SubtotalGroup

        If 类别 = "全部" Then

            ' StopRedraw and ResumeRedraw bracket the rebuild so the grid repaints once; every
            ' branch repeats this same clear, configure, add two groups, Subtotal, scroll
            ' sequence.
            Table_库存统计.StopRedraw()

            '先清除原有的分组
            Table_库存统计.SubtotalGroups.Clear()
            '让数据分组在数据的下方显示
            Table_库存统计.GroupAboveData = False
            '不显示树形
            Table_库存统计.TreeVisible = False
            '溢出结点
            Table_库存统计.SpillNode = True

            '根据第一个分组信息设置结点
            SubtotalGroup1 = New Foxtable.SubtotalGroup
            ' Two groups are added: a per-category sum, then a "*" group that totals everything
            ' once. The grand total also sums 剩余数量 and 归还数量, which the per-category rows leave
            ' out.
            SubtotalGroup1.Aggregate = AggregateEnum.Sum
            SubtotalGroup1.GroupOn = "产品类别"
            SubtotalGroup1.TotalOn = "入库数量,销售数量,借出数量,未还数量,可用数量,产品押金"
            SubtotalGroup1.Caption = "[ {0} ] 小计:"
            Table_库存统计.SubtotalGroups.Add(SubtotalGroup1)

            '根据第二个分组信息设置结点
            SubtotalGroup1 = New Foxtable.SubtotalGroup
            SubtotalGroup1.Aggregate = AggregateEnum.Sum
            SubtotalGroup1.GroupOn = "*"
            SubtotalGroup1.TotalOn = "入库数量,销售数量,剩余数量,可用数量,借出数量,归还数量,未还数量,产品押金"
            SubtotalGroup1.Caption = "总计:"
            Table_库存统计.SubtotalGroups.Add(SubtotalGroup1)

            '按照工具栏中的最后一个分组方式进行分组
            Table_库存统计.Subtotal(False)


            Table_库存统计.ResumeRedraw()

            ' With GroupAboveData False the grand total is the last row, and Count(True) includes
            ' subtotal rows; e.g. 10 data rows, 3 category subtotals and 1 total give 14 rows, so
            ' ShowCell(13, 0) scrolls to the total.
            Table_库存统计.ShowCell(Table_库存统计.Rows.Count(True) - 1, 0)


        ElseIf 类别 = "销售" Then

            Table_销售数据.StopRedraw()

            '先清除原有的分组
            Table_销售数据.SubtotalGroups.Clear()
            '让数据分组在数据的下方显示
            Table_销售数据.GroupAboveData = False
            '不显示树形
            Table_销售数据.TreeVisible = False
            '溢出结点
            Table_销售数据.SpillNode = True

            '根据第一个分组信息设置结点
            SubtotalGroup2 = New Foxtable.SubtotalGroup
            SubtotalGroup2.Aggregate = AggregateEnum.Sum
            ' Sales are subtotalled per date before the overall total.
            SubtotalGroup2.GroupOn = "销售日期"
            SubtotalGroup2.TotalOn = "数量,运输补贴,已优惠,应收金额,实收金额,收入差异"
            SubtotalGroup2.Caption = "[ {0} ] 小计:"
            Table_销售数据.SubtotalGroups.Add(SubtotalGroup2)

            '根据第二个分组信息设置结点
            SubtotalGroup2 = New Foxtable.SubtotalGroup
            SubtotalGroup2.Aggregate = AggregateEnum.Sum
            SubtotalGroup2.GroupOn = "*"
            SubtotalGroup2.TotalOn = "数量,运输补贴,已优惠,应收金额,实收金额,收入差异"
            SubtotalGroup2.Caption = "总计:"
            Table_销售数据.SubtotalGroups.Add(SubtotalGroup2)

            '按照工具栏中的最后一个分组方式进行分组
            Table_销售数据.Subtotal(False)


            Table_销售数据.ResumeRedraw()

            Table_销售数据.ShowCell(Table_销售数据.Rows.Count(True) - 1, 0)


        ElseIf 类别 = "入货" Then

            Table_入库记录.StopRedraw()

            '先清除原有的分组
            Table_入库记录.SubtotalGroups.Clear()
            '让数据分组在数据的下方显示
            Table_入库记录.GroupAboveData = False
            '不显示树形
            Table_入库记录.TreeVisible = False
            '溢出结点
            Table_入库记录.SpillNode = True

            '根据第一个分组信息设置结点
            SubtotalGroup3 = New Foxtable.SubtotalGroup
            SubtotalGroup3.Aggregate = AggregateEnum.Sum
            SubtotalGroup3.GroupOn = "入库日期"
            ' Unit prices are summed like the quantities, so their subtotals are totals of prices,
            ' not averages.
            SubtotalGroup3.TotalOn = "入库单价,销售单价,入库数量,总金额"
            SubtotalGroup3.Caption = "[ {0} ] 小计:"
            Table_入库记录.SubtotalGroups.Add(SubtotalGroup3)

            '根据第二个分组信息设置结点
            SubtotalGroup3 = New Foxtable.SubtotalGroup
            SubtotalGroup3.Aggregate = AggregateEnum.Sum
            SubtotalGroup3.GroupOn = "*"
            SubtotalGroup3.TotalOn = "入库单价,销售单价,入库数量,总金额"
            SubtotalGroup3.Caption = "总计:"
            Table_入库记录.SubtotalGroups.Add(SubtotalGroup3)

            '按照工具栏中的最后一个分组方式进行分组
            Table_入库记录.Subtotal(False)


            Table_入库记录.ResumeRedraw()

            Table_入库记录.ShowCell(Table_入库记录.Rows.Count(True) - 1, 0)

        ElseIf 类别 = "借货" Then

            Table_借货记录.StopRedraw()

            '先清除原有的分组
            Table_借货记录.SubtotalGroups.Clear()
            '让数据分组在数据的下方显示
            Table_借货记录.GroupAboveData = False
            '不显示树形
            Table_借货记录.TreeVisible = False
            '溢出结点
            Table_借货记录.SpillNode = True

            '根据第一个分组信息设置结点
            SubtotalGroup4 = New Foxtable.SubtotalGroup
            SubtotalGroup4.Aggregate = AggregateEnum.Sum
            ' Loans are subtotalled per owner name; returns below use the same grouping.
            SubtotalGroup4.GroupOn = "业主姓名"
            SubtotalGroup4.TotalOn = "借出数量,未还数量,小计"
            SubtotalGroup4.Caption = "[ {0} ] 小计:"
            Table_借货记录.SubtotalGroups.Add(SubtotalGroup4)

            '根据第二个分组信息设置结点
            SubtotalGroup4 = New Foxtable.SubtotalGroup
            SubtotalGroup4.Aggregate = AggregateEnum.Sum
            SubtotalGroup4.GroupOn = "*"
            SubtotalGroup4.TotalOn = "借出数量,未还数量,小计"
            SubtotalGroup4.Caption = "总计:"
            Table_借货记录.SubtotalGroups.Add(SubtotalGroup4)

            '按照工具栏中的最后一个分组方式进行分组
            Table_借货记录.Subtotal(False)


            Table_借货记录.ResumeRedraw()

            Table_借货记录.ShowCell(Table_借货记录.Rows.Count(True) - 1, 0)

        ElseIf 类别 = "还货" Then

            Table_还货记录.StopRedraw()

            '先清除原有的分组
            Table_还货记录.SubtotalGroups.Clear()
            '让数据分组在数据的下方显示
            Table_还货记录.GroupAboveData = False
            '不显示树形
            Table_还货记录.TreeVisible = False
            '溢出结点
            Table_还货记录.SpillNode = True

            '根据第一个分组信息设置结点
            SubtotalGroup5 = New Foxtable.SubtotalGroup
            SubtotalGroup5.Aggregate = AggregateEnum.Sum
            SubtotalGroup5.GroupOn = "业主姓名"
            SubtotalGroup5.TotalOn = "归还数量,返还押金"
            SubtotalGroup5.Caption = "[ {0} ] 小计:"
            Table_还货记录.SubtotalGroups.Add(SubtotalGroup5)

            '根据第二个分组信息设置结点
            SubtotalGroup5 = New Foxtable.SubtotalGroup
            SubtotalGroup5.Aggregate = AggregateEnum.Sum
            SubtotalGroup5.GroupOn = "*"
            SubtotalGroup5.TotalOn = "归还数量,返还押金"
            SubtotalGroup5.Caption = "总计:"
            Table_还货记录.SubtotalGroups.Add(SubtotalGroup5)

            '按照工具栏中的最后一个分组方式进行分组
            Table_还货记录.Subtotal(False)


            Table_还货记录.ResumeRedraw()

            Table_还货记录.ShowCell(Table_还货记录.Rows.Count(True) - 1, 0)

        End If


    End Sub


    Sub AfterLoad_57284a6e(ByVal e As Foxtable.FormEventArgs) '库存统计 -> 窗体 -> 载入后

        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        ' The date picker starts three years after today.
        DateTimePicker1.Value = Date.Today.AddYears(3)

        Dim ComboBox1 As Foxtable.WinForm.ComboBox

        DataTables("产品类别").LoadFilter = ""
        ' With the load filter cleared, Load brings in every category row so the combo list and
        ' tree below see all categories.
        DataTables("产品类别").Load(True)
        ComboBox1 = e.Form.Controls("ComboBox1")
        ComboBox1.ComboList = DataTables("产品类别").GetComboListString("类别名称", "", "")

        ' Only rows whose [id] is null are loaded, so the statistics table starts with that
        ' subset.
        DataTables("库存统计").LoadFilter = "[id] Is NULL"
        DataTables("库存统计").Load(True)
        ' Builds the left tree from the 产品类别 table, one node per 类别名称 value.
        e.Form.Controls("TreeView1").BuildTree("产品类别", "类别名称") '构建左侧树

    End Sub


    Sub Click_5eb4ac24(ByVal e As Foxtable.ControlEventArgs) '内容面板 -> 添加记录 -> 被单击

        Dim result As DialogResult
        ' After confirmation the form is filled from the current 入库记录 row and switched from add
        ' mode to edit mode.
        result = MessageBox.Show("确定要[ 修改 ]该产品信息吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = DialogResult.OK Then

            Dim RadioButton1 As WinForm.RadioButton = e.Form.Controls("RadioButton1")
            Dim RadioButton2 As WinForm.RadioButton = e.Form.Controls("RadioButton2")

            e.Form.Controls("TextBox1").Value = Tables("入库记录").Current("产品编号")
            ' The product number is locked so an edit cannot change which product the row
            ' identifies.
            e.Form.Controls("TextBox1").Enabled = False
            e.Form.Controls("TextBox2").Value = Tables("入库记录").Current("产品名称")
            e.Form.Controls("TextBox3").Value = Tables("入库记录").Current("来源")
            e.Form.Controls("TextBox4").Value = Tables("入库记录").Current("净重")
            e.Form.Controls("TextBox5").Value = Tables("入库记录").Current("RP使用")
            e.Form.Controls("ComboBox1").Value = Tables("入库记录").Current("产品类别")
            e.Form.Controls("TextBox6").Value = Tables("入库记录").Current("销售单价")
            ' A promoted product checks RadioButton1 and shows its promotion price; otherwise
            ' RadioButton2 is checked and the promotion price box is emptied.
            If Tables("入库记录").Current("促销") = True Then
                RadioButton1.Checked = True
                e.Form.Controls("TextBox7").Value = Tables("入库记录").Current("促销单价")
            Else
                RadioButton2.Checked = True
                e.Form.Controls("TextBox7").Value = ""
            End If
            e.Form.Controls("数量").Value = ""
            ' Quantity is emptied and locked in edit mode, and Button1 is hidden in favour of
            ' Button9, so only the edit action is offered.
            e.Form.Controls("数量").Enabled = False
            e.Form.Controls("PictureBox17").Visible = False
            e.Form.Controls("DateTimePicker1").Value = Tables("入库记录").Current("到期日期")
            e.Form.Controls("Button1").Visible = False
            e.Form.Controls("Button9").Visible = True

        End If

    End Sub


    Sub KeyPress_5fdf7582(ByVal e As Foxtable.ControlKeyPressEventArgs) '添加记录 -> 数量 -> 敲击键盘

        '定义只能输入数字
        If Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) OrElse Not (Char.IsNumber(e.KeyChar) OrElse Char.IsControl(e.KeyChar)) Then
            ' Only digits and control keys get through; the Not clause alone already refuses
            ' punctuation and symbols. Char.IsNumber also accepts other Unicode numerals such as
            ' superscript digits, not just 0 to 9.
            e.Cancel = True
        End If

    End Sub


End Module
