Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    '##########################################################################################################
    Public Sub Click_ec7b12af(ByVal e As Foxtable.ControlEventArgs)
        '   登录账号不能为空
        Dim account As String = e.Form.Controls("登录账号").Value
        '   登录密码
        Dim password As String
        '   重复密码
        Dim repassword As String
        '   用户名称
        Dim username As String = e.Form.Controls("用户名称").Value
        '   获取两次密码的输入
        password = e.Form.Controls("登录密码").Value
        repassword = e.Form.Controls("重复密码").Value
        '   判断输入情况
        If account = "" Then
            ' Each check below shows a message, sets Cancel and returns at once, so only the first
            ' problem is reported and no row is added until every check passes. An empty box whose
            ' Value is Nothing also fails these tests, because VB compares Nothing as equal to "".
            MessageBox.Show("请输入登录账号,只能为数字或小写英文字母!", "错误提示", MessageBoxButtons.OK, _
                         MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If
        If username = "" Then
            MessageBox.Show("请输入用户名称,只能输入中文!", "错误提示", MessageBoxButtons.OK, _
                         MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If
        ' OrElse stops at the first empty box, so both passwords must be filled before they are
        ' compared below.
        If password = "" OrElse repassword = "" Then
            MessageBox.Show("请输入两次密码,不能留空!", "错误提示", MessageBoxButtons.OK, _
                         MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If
        ' Under Option Compare Text this comparison ignores case, so "Abc" and "abc" count as the
        ' same password.
        If password <> repassword Then
            MessageBox.Show("两次密码输入不一致,请重新输入!", "错误提示", MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If
        '   判断是否已存在该用户
        Dim foundrows As Foxtable.DataRow = GlobalProperties.DataTables("账户管理").Find("[用户账号] = '" + account.Replace("'", "''") + "' ", "", 0)
        ' Find gives Nothing when no row has this account, and quote doubling keeps the typed
        ' account inside the literal. Any match means the account already exists, so the method
        ' stops without adding a row.
        If Not foundrows Is Nothing Then
            MessageBox.Show("系统中已存在该登录账号,不能重复!", "错误提示", MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        Else
            '   可以创建用户
            '   获取窗体中的复选框
            Dim checkbox_product_sale As Foxtable.WinForm.CheckBox
            Dim checkbox_stock_query As Foxtable.WinForm.CheckBox
            Dim checkbox_stock_total As Foxtable.WinForm.CheckBox
            Dim checkbox_goods_storage As Foxtable.WinForm.CheckBox
            Dim checkbox_borrow_produce As Foxtable.WinForm.CheckBox
            Dim checkbox_owner_give As Foxtable.WinForm.CheckBox
            Dim checkbox_borrow_manage As Foxtable.WinForm.CheckBox
            Dim checkbox_goods_manage As Foxtable.WinForm.CheckBox
            Dim checkbox_system_set As Foxtable.WinForm.CheckBox
            Dim checkbox_create_report As Foxtable.WinForm.CheckBox
            '   赋值
            checkbox_product_sale = e.Form.Controls("产品销售")
            ' The permission boxes are looked up by name, and each one maps to the column of the
            ' same name written below.
            checkbox_stock_query = e.Form.Controls("库存查询")
            checkbox_stock_total = e.Form.Controls("库存统计")
            checkbox_goods_storage = e.Form.Controls("商品入库")
            checkbox_borrow_produce = e.Form.Controls("借货登记")
            checkbox_owner_give = e.Form.Controls("业主还货")
            checkbox_borrow_manage = e.Form.Controls("借货管理")
            checkbox_goods_manage = e.Form.Controls("商品管理")
            checkbox_system_set = e.Form.Controls("系统设置")
            checkbox_create_report = e.Form.Controls("生成报表")
            '   创建新的用户数据
            '   获取数据表
            foundrows = GlobalProperties.DataTables("账户管理").AddNew(1)
            '   赋值
            foundrows.Item("用户账号") = account
            foundrows.Item("用户姓名") = username
            ' Only the MD5 result of the password goes into the row. The typed text itself is not
            ' stored.
            foundrows.Item("用户密码") = Foxtable.EncryptFunction.MD5Encrypt(password)
            ' New accounts start with 账号状态 True and 用户状态 False. 用户状态 is the flag the delete
            ' handler checks before it allows an account to be removed.
            foundrows.Item("账号状态") = True
            foundrows.Item("用户状态") = False
            '   赋值  
            If checkbox_product_sale.Checked = True Then
                foundrows.Item("产品销售") = True
            Else
                foundrows.Item("产品销售") = False
            End If
            '   赋值
            If checkbox_stock_query.Checked = True Then
                ' One box controls two columns. Ticking 库存查询 also grants 销售明细, and clearing it
                ' clears both.
                foundrows.Item("库存查询") = True
                foundrows.Item("销售明细") = True
            Else
                foundrows.Item("库存查询") = False
                foundrows.Item("销售明细") = False
            End If
            '   赋值
            If checkbox_stock_total.Checked = True Then
                foundrows.Item("库存统计") = True
            Else
                foundrows.Item("库存统计") = False
            End If
            '   赋值
            If checkbox_goods_storage.Checked = True Then
                foundrows.Item("商品入库") = True
            Else
                foundrows.Item("商品入库") = False
            End If
            '   赋值
            If checkbox_borrow_produce.Checked = True Then
                foundrows.Item("借货登记") = True
            Else
                foundrows.Item("借货登记") = False
            End If
            '   赋值
            If checkbox_owner_give.Checked = True Then
                foundrows.Item("业主还货") = True
            Else
                foundrows.Item("业主还货") = False
            End If
            '   赋值
            If checkbox_borrow_manage.Checked = True Then
                foundrows.Item("借货管理") = True
            Else
                foundrows.Item("借货管理") = False
            End If
            '   赋值
            If checkbox_goods_manage.Checked = True Then
                foundrows.Item("商品管理") = True
            Else
                foundrows.Item("商品管理") = False
            End If
            '   赋值
            If checkbox_system_set.Checked = True Then
                foundrows.Item("系统设置") = True
            Else
                foundrows.Item("系统设置") = False
            End If
            '   赋值
            If checkbox_create_report.Checked = True Then
                foundrows.Item("生成报表") = True
            Else
                foundrows.Item("生成报表") = False
            End If
            '   保存数据
            GlobalProperties.DataTables("账户管理").Save()
            ' After the save, the grid is narrowed to the new account so it is visible at once.
            GlobalProperties.Tables("账户管理").Filter = "[用户账号] = '" + account.Replace("'", "''") + "'"
            MessageBox.Show("恭喜你! 增加用户成功!")
            ' The fields and all ten boxes are reset only after a successful save, ready for the
            ' next account.
            e.Form.Controls("登录账号").Value = ""
            e.Form.Controls("用户名称").Value = ""
            e.Form.Controls("登录密码").Value = ""
            e.Form.Controls("重复密码").Value = ""
            checkbox_product_sale.Checked = False
            checkbox_stock_query.Checked = False
            checkbox_stock_total.Checked = False
            checkbox_goods_storage.Checked = False
            checkbox_borrow_produce.Checked = False
            checkbox_owner_give.Checked = False
            checkbox_borrow_manage.Checked = False
            checkbox_goods_manage.Checked = False
            checkbox_system_set.Checked = False
            checkbox_create_report.Checked = False
            ' The tree is rebuilt after Save so it includes the new account.
            e.Form.Controls("TreeView1").BuildTree("账户管理", "用户账号")
        End If
    End Sub

    '##########################################################################################################
    Public Sub AfterSelectNode_f36fb723(ByVal e As Foxtable.TreeViewEventArgs)
        Dim myPicture As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        myPicture.Image = GlobalProperties.GetImage("")
        ' The chosen node's text is the category name, and it is copied into the category box.
        e.Form.Controls("ComboBox1").Value = e.Node.Text
        Dim TmpFind As Foxtable.DataRow
        TmpFind = GlobalProperties.DataTables("产品类别").Find("[类别名称] = '" + Replace(e.Node.Text, "'", "''") + "' ", "", 0)
        ' The stored discount is a fraction that is scaled by 100 for display. For example, 0.9
        ' shows "该类别产品: 90 折".
        e.Form.Controls("信息提示").Text = "该类别产品: " + CStr(Val(TmpFind.Item("折扣")) * 100) + " 折"
        e.Form.Controls("PictureBox17").Visible = False

    End Sub
    Public Sub Click_f5405b60(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub
    ''' <summary>
    ''' Turns the current borrow row's unreturned quantity into a sale dated today. It then moves
    ''' the stock, owner and borrow totals by that quantity and saves everything with one call.
    ''' </summary>
    Public Sub Click_f652ec9d(ByVal e As Foxtable.ControlEventArgs)

        Dim result As DialogResult = MessageBox.Show("确定要[ 要将该过期借货记录转换成销售 ]吗?", "确认提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = DialogResult.OK Then
            ' With no rows, or with nothing left unreturned, the record counts as already
            ' converted, and the method returns before any table is touched.
            If GlobalProperties.Tables("借货记录").Rows.Count = 0 OrElse GlobalProperties.Tables("借货记录").Current.Item("未还数量") = 0 Then
                MessageBox.Show("该商品已经转换成当天销售,无需再转换!", "温馨提示")
                Return
            End If
            ' Only the stock-in rows for this product are loaded. The Find below then takes the
            ' first of them as the source of product details.
            GlobalProperties.DataTables("入库记录").LoadFilter = "[产品编号] = '" & GlobalProperties.Tables("借货记录").Current.Item("产品编号") & "'"
            GlobalProperties.DataTables("入库记录").Load(True)
            Dim foundrows As Foxtable.DataRow = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & GlobalProperties.Tables("借货记录").Current.Item("产品编号") & "' ", "", 0)
            ' The new sale copies product details from the stock-in row, and its prices and
            ' amounts from the borrow row.
            Dim newrow As Foxtable.DataRow = GlobalProperties.DataTables("销售数据").AddNew(1)
            newrow.Item("产品编号") = foundrows.Item("产品编号")
            newrow.Item("产品名称") = foundrows.Item("产品名称")
            newrow.Item("产品类别") = foundrows.Item("产品类别")
            newrow.Item("销售日期") = DateTime.Today
            newrow.Item("数量") = GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            newrow.Item("客户类别") = "借货转销售"
            newrow.Item("RP使用") = foundrows.Item("RP使用")
            newrow.Item("来源") = foundrows.Item("来源")
            newrow.Item("净重") = foundrows.Item("净重")
            newrow.Item("运输补贴") = 0
            ' Borrow price times discount. For example, a price of 20 at discount 0.9 gives 18.
            newrow.Item("折后单价") = Val(GlobalProperties.Tables("借货记录").Current.Item("借货单价")) * Val(GlobalProperties.Tables("借货记录").Current.Item("折扣"))
            newrow.Item("单价") = GlobalProperties.Tables("借货记录").Current.Item("借货单价")
            ' Both the amount due and the amount received take the borrow row's subtotal, so no
            ' cash difference is recorded.
            newrow.Item("应收金额") = GlobalProperties.Tables("借货记录").Current.Item("小计")
            newrow.Item("实收金额") = GlobalProperties.Tables("借货记录").Current.Item("小计")
            ' Full price minus discounted price over the unreturned quantity. For example, price
            ' 20, quantity 3 and discount 0.9 give 60 − 54 = 6.
            newrow.Item("已优惠") = (Val(GlobalProperties.Tables("借货记录").Current.Item("借货单价")) * Val(GlobalProperties.Tables("借货记录").Current.Item("未还数量"))) - (Val(GlobalProperties.Tables("借货记录").Current.Item("借货单价")) * Val(GlobalProperties.Tables("借货记录").Current.Item("折扣")) * Val(GlobalProperties.Tables("借货记录").Current.Item("未还数量")))
            newrow.Item("促销单价") = 0
            newrow.Item("收入差异") = 0

            ' The product's stock row is reloaded, and the unreturned quantity moves from
            ' remaining and available into sold.
            GlobalProperties.DataTables("库存统计").LoadFilter = "[产品编号] = '" & GlobalProperties.Tables("借货记录").Current.Item("产品编号") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)
            Dim oldrow As Foxtable.DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & GlobalProperties.Tables("借货记录").Current.Item("产品编号") & "' ", "", 0)
            oldrow.Item("销售数量") = oldrow.Item("销售数量") + GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            oldrow.Item("剩余数量") = oldrow.Item("剩余数量") - GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            oldrow.Item("可用数量") = oldrow.Item("可用数量") - GlobalProperties.Tables("借货记录").Current.Item("未还数量")

            ' The owner's summary row treats the converted quantity as returned and adds the
            ' borrow subtotal to 返还押金.
            GlobalProperties.DataTables("借货统计").LoadFilter = "[业主姓名] = '" & Replace(GlobalProperties.Tables("借货记录").Current.Item("业主姓名"), "'", "''") & "'"
            GlobalProperties.DataTables("借货统计").Load(True)
            Dim oldrow2 As Foxtable.DataRow = GlobalProperties.DataTables("借货统计").Find("[业主姓名] = '" & Replace(GlobalProperties.Tables("借货记录").Current.Item("业主姓名"), "'", "''") & "'", "", 0)
            oldrow2.Item("归还数量") = oldrow2.Item("归还数量") + GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            oldrow2.Item("未还数量") = oldrow2.Item("未还数量") - GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            oldrow2.Item("返还押金") = Val(oldrow2.Item("返还押金")) + Val(GlobalProperties.Tables("借货记录").Current.Item("小计"))

            ' Matching on the current record's id finds that record's DataTable row. Its returned
            ' count must be raised before the next line brings the unreturned count down by the
            ' same value read through Current.
            Dim oldrow3 As Foxtable.DataRow = GlobalProperties.DataTables("借货记录").Find("[id] = '" & GlobalProperties.Tables("借货记录").Current.Item("id") & "'", "", 0)
            oldrow3.Item("还货日期") = DateTime.Today
            oldrow3.Item("归还数量") = oldrow3.Item("归还数量") + GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            oldrow3.Item("未还数量") = oldrow3.Item("未还数量") - GlobalProperties.Tables("借货记录").Current.Item("未还数量")
            ' The subtotal drops by the current subtotal. For example, 3 returned with 2
            ' unreturned ends as 5 returned and 0 unreturned.
            oldrow3.Item("小计") = Val(oldrow3.Item("小计")) - Val(GlobalProperties.Tables("借货记录").Current.Item("小计"))
            MessageBox.Show("成功将该过期借货记录转换成当天销售!", "系统提示")
            ' A single DataTables.Save call writes the new sale and all three edited tables
            ' together. It runs after the success message has been shown.
            GlobalProperties.DataTables.Save()
        End If
    End Sub
    ''' <summary>
    ''' Loads the stock rows whose 可用数量 is 0, then applies the same on-screen filter and category
    ''' subtotals as the unreturned statistics, summing stock-in and sold counts instead of lent and
    ''' returned ones.
    ''' </summary>
    Public Sub Click_f6c9c6a6(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("统计类型").Text = "☆☆☆[ 统计类型-< 0库存统计> ]☆☆☆"
        '   根据不同的查询条件进行查询
        GlobalProperties.DataTables("库存统计").LoadFilter = " [可用数量] = '0'"
        GlobalProperties.DataTables("库存统计").Load(True)
        ' The column list swaps the lent and returned columns for 入库数量 and 销售数量.
        GlobalProperties.Tables("库存统计").SetColVisibleWidth("产品编号|80|产品类别|70|产品名称|150|促销|50|零售单价|60|促销单价|60|入库数量|60|销售数量|60|剩余数量|60|可用数量|60|未还数量|82")
        ' FilterString starts as Nothing, which compares as empty, so " And " is added only
        ' between conditions. For example, category "A" and name "x" give "产品类别 = 'A' And 产品名称
        ' like '%x%' ".
        Dim FilterString As String
        With e.Form.Controls("ComboBox1")
            If .Value IsNot Nothing Then
                FilterString = "产品类别 = '" & Replace(.Value, "'", "''") & "'"
            End If
        End With
        With e.Form.Controls("TextBox1")
            If .Value IsNot Nothing Then
                If FilterString > "" Then FilterString = FilterString + " And "
                FilterString = FilterString + "产品编号 like '%" & Replace(.Value, "'", "''") & "%' "
            End If
        End With
        With e.Form.Controls("TextBox2")
            If .Value IsNot Nothing Then
                If FilterString > "" Then FilterString = FilterString + " And "
                FilterString = FilterString + "产品名称 like '%" & Replace(.Value, "'", "''") & "%' "
            End If
        End With
        ' If none of the three inputs is set, any earlier filter is removed.
        If FilterString > "" Then
            GlobalProperties.Tables("库存统计").Filter = FilterString
        Else
            GlobalProperties.Tables("库存统计").Filter = ""
        End If
        With GlobalProperties.Tables("库存统计")
            .StopRedraw()
            ' Old groups are cleared first, so repeated clicks do not stack duplicate subtotal
            ' rows.
            .SubtotalGroups.Clear()
            .GroupAboveData = False
            .TreeVisible = False
            .SpillNode = True
            Dim g As New Foxtable.SubtotalGroup
            g.Aggregate = Foxtable.AggregateEnum.Sum
            g.GroupOn = "产品类别"
            g.TotalOn = "入库数量,销售数量,剩余数量,可用数量,未还数量"
            g.Caption = "{0} 小计:"
            .SubtotalGroups.Add(g)
            ' A new SubtotalGroup is created, so the first group stays unchanged. Grouping on "*"
            ' adds one grand-total row over the whole table.
            g = New Foxtable.SubtotalGroup
            g.Aggregate = Foxtable.AggregateEnum.Sum
            g.GroupOn = "*"
            g.TotalOn = "入库数量,销售数量,剩余数量,可用数量,未还数量"
            g.Caption = "总计:"
            .SubtotalGroups.Add(g)
            .Subtotal(False)
            .ResumeRedraw()
            ' Scrolls to the last row so the grand total can be seen.
            .ShowCell(.Rows.Count(True) - 1, 0)
        End With
    End Sub
    ''' <summary>
    ''' Turns the main form's sale and borrow buttons back on. It then reloads the sales and return
    ''' tables with a filter that keeps only rows whose id is null, replacing the rows loaded
    ''' before, and closes the form.
    ''' </summary>
    Public Sub Click_fb51155e(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("主界面").Controls("销售").Enabled = True
        GlobalProperties.Forms("主界面").Controls("借货").Enabled = True
        GlobalProperties.DataTables("销售数据").LoadFilter = "[id] Is NULL"
        GlobalProperties.DataTables("销售数据").Load(True)
        GlobalProperties.DataTables("还货记录").LoadFilter = "[id] Is NULL"
        GlobalProperties.DataTables("还货记录").Load(True)
        e.Form.Close()
    End Sub
    ''' <summary>
    ''' Any edit to the product code clears the tip text and the PictureBox16 image left by the
    ''' previous lookup.
    ''' </summary>
    Public Sub TextChanged_fb615de1(ByVal e As Foxtable.ControlEventArgs)
        Dim myPicture As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
        myPicture.Image = GlobalProperties.GetImage("")
        e.Form.Controls("信息提示").Text = ""

    End Sub

    ''' <summary>
    ''' On leaving the box, PictureBox5 returns to its idle icon. The Enter handler below swaps in
    ''' the active icon.
    ''' </summary>
    Public Sub Leave_fb615de1(ByVal e As Foxtable.ControlEventArgs)
        Dim myPicture As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox5")
        myPicture.Image = GlobalProperties.GetImage("Images\b (23).png")
    End Sub
    Public Sub Enter_fb615de1(ByVal e As Foxtable.ControlEventArgs)
        Dim myPicture As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox5")
        myPicture.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub
End Module
