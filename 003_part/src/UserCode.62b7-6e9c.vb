' Event handlers for a Foxtable sales and stock form set. The pricing handler reads the current
' stock-in row and its category's discount, then fills the price, total, saving, subsidy and cash
' controls by the customer type in the sender. Other handlers swap focus icons, step through and
' export loan records, rebuild a grand-total stock view when a category node is picked, open the
' form with filtered tables and total the loans. They share state only through the global tables
' and their current rows, and Option Compare Text makes string comparisons ignore case.
Option Compare Text
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Recomputes the sale figures when the customer type text changes; numbers are kept in String
    ''' variables and read back through Val, which gives 0 for non-numeric text, so a blank quantity
    ''' yields totals of 0.
    ''' </summary>
    Public Sub TextChanged_62b79c37(ByVal e As Foxtable.ControlEventArgs)
        Dim Category As String
        Dim CategoryRow As Foxtable.DataRow

        Dim RetailPrice As String
        Dim PromotionPrice As String

        Dim TotalMoney As String
        Dim Discount As String
        Dim DiscountedPrice As String
        Dim ShippingSubsidy As String


        ' An empty customer type sets every result to 未知 and clears the cash field before any
        ' table lookup runs.
        If e.Sender.Text = "" Then
            e.Form.Controls("折后单价").Text = "未知"
            e.Form.Controls("总金额").Text = "未知"
            e.Form.Controls("已优惠").Text = "未知"
            e.Form.Controls("促销单价").Text = "未知"
            e.Form.Controls("收到现金").value = ""
            Exit Sub
        End If

        Category = GlobalProperties.Tables("入库记录").Current("产品类别")
        ' Single quotes in the category are doubled so the name stays one literal inside the
        ' filter expression.
        CategoryRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] = '" & Replace(Category, "'", "''") & "' ", "", 0)

        RetailPrice = GlobalProperties.Tables("入库记录").Current("销售单价")
        PromotionPrice = GlobalProperties.Tables("入库记录").Current("促销单价")

        Discount = CategoryRow("折扣")

        ' The promotion flag of the current stock-in row decides which precomputed figures the
        ' last branch below shows.
        If GlobalProperties.Tables("入库记录").Current("促销") = True Then
            ' The promotional total adds 10% to the promotion price, e.g. 3 × 20 × 1.1 = 66.
            TotalMoney = Val(e.Form.Controls("出售数量").Text) * Val(PromotionPrice) * 1.1
            DiscountedPrice = Val(PromotionPrice)
            ' The shipping subsidy is that extra 10%: 66 − 20 × 3 = 6.
            ShippingSubsidy = Val(TotalMoney) - Val(e.Form.Controls("出售数量").Text) * Val(PromotionPrice)
        Else
            ' The category discount is a multiplier, e.g. price 50, quantity 2, discount 0.8 gives
            ' 80, and DiscountedPrice becomes the unit price 40.
            TotalMoney = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) * Val(Discount)
            DiscountedPrice = Val(RetailPrice) * Val(Discount)
            ShippingSubsidy = "0"
        End If


        ' Retail customers pay list price with no category discount, promotion or subsidy,
        ' whatever the flag above.
        If e.Sender.Text = "零售" Then

            e.Form.Controls("折后单价").Text = RetailPrice & " 元"
            e.Form.Controls("总金额").Text = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) & " 元"
            e.Form.Controls("已优惠").Text = "0 元"
            e.Form.Controls("促销单价").Text = "不享受"
            e.Form.Controls("运输补贴").Text = "0 元"
            e.Form.Controls("收到现金").value = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text)
            e.Form.Controls("错误提示").Text = "应收金额: " & e.Form.Controls("总金额").Text
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False

        ElseIf e.Sender.Text = "VIP会员" Then

            ' VIP members get the category discount on the retail price even on promoted rows,
            ' e.g. 50 × 0.8 shows 40 元.
            e.Form.Controls("折后单价").Text = Val(RetailPrice) * Val(Discount) & " 元"
            e.Form.Controls("促销单价").Text = "不享受"
            e.Form.Controls("运输补贴").Text = "0 元"
            e.Form.Controls("总金额").Text = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) * Val(Discount) & " 元"
            e.Form.Controls("收到现金").value = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) * Val(Discount)
            ' The saving is the list total minus the discounted total: 50 × 2 − 80 = 20.
            e.Form.Controls("已优惠").Text = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) - Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) * Val(Discount) & " 元"
            e.Form.Controls("错误提示").Text = "应收金额: " & e.Form.Controls("总金额").Text
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False
        Else
            ' Any other customer type shows the figures chosen by the promotion flag.
            e.Form.Controls("折后单价").Text = DiscountedPrice & " 元"
            e.Form.Controls("总金额").Text = TotalMoney & " 元"
            e.Form.Controls("收到现金").value = TotalMoney

            ' The saving compares unit prices times quantity, so the 10% subsidy is not counted:
            ' price 50, promotion 20, quantity 3 gives 150 − 60 = 90.
            e.Form.Controls("已优惠").Text = Val(RetailPrice) * Val(e.Form.Controls("出售数量").Text) - Val(DiscountedPrice) * Val(e.Form.Controls("出售数量").Text) & " 元"
            e.Form.Controls("运输补贴").Text = ShippingSubsidy & " 元"


            e.Form.Controls("促销单价").Text = GlobalProperties.Tables("入库记录").Current("促销单价") & " 元"
            e.Form.Controls("错误提示").Text = "应收金额: " & TotalMoney & " 元"

            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False

        End If

    End Sub
    ''' <summary>
    ''' Shows the focused icon while the control has focus; Leave_62b79c37 puts the other image
    ''' back.
    ''' </summary>
    Public Sub Enter_62b79c37(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox6 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox6")
        PictureBox6.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub
    Public Sub Leave_62b79c37(ByVal e As Foxtable.ControlEventArgs)
        Dim PictureBox6 As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox6")
        PictureBox6.Image = GlobalProperties.GetImage("Images\b (21).png")
    End Sub
    Public Sub Click_650e7bf7(ByVal e As Foxtable.ControlEventArgs)
        With GlobalProperties.Tables("借货记录")
            ' Steps the loan table's current row back by one.
            .Position -= 1
        End With
    End Sub
    Public Sub Click_67bcc8a8(ByVal e As Foxtable.ControlEventArgs)
        ' Permission comes from the 生成报表 flag of the current account row; without it nothing is
        ' exported.
        If GlobalProperties.Tables("账户管理").Current("生成报表") = false Then 
            Messagebox.Show("对不起!您没有生成报表的权限!","错误提示",Messageboxbuttons.Ok,MessageBoxIcon.Warning )
            exit sub
        end if  
        ' OrElse keeps Current from being read on an empty table; a current row with 0 outstanding
        ' also blocks the export.
        If GlobalProperties.Tables("借货记录").Rows.Count = 0 orelse GlobalProperties.Tables("借货记录").Current("未还数量") = 0 Then
            messagebox.show("您尚未选中已过期未还的借出商品记录,不能生成报表!","错误提示",Messageboxbuttons.OK ,MessageBoxIcon.Error )
        Else
            '制作报表
            Dim s As New SaveExcelFlags
            s.RowNumber = True
            s.CellStyle = True
            ' Writes the table with row numbers and cell styles to a fixed relative path, then
            ' starts a process on that same file.
            GlobalProperties.Tables("借货记录").SaveExcel("excel\过期未还借货记录.xls", "借货记录", s)
            '打开报表
            Dim p as New Foxtable.Process
            P.File= "excel\过期未还借货记录.xls"
            P.Start()
        End If        
    End Sub
    ''' <summary>
    ''' Handles a category node selection: filters stock, shows the category's discount, resets the
    ''' add-category inputs and rebuilds the total.
    ''' </summary>
    Public Sub AfterSelectNode_68105a9e(ByVal e As Foxtable.TreeViewEventArgs)
        Dim CategoryRow As Foxtable.DataRow
        Dim g As Foxtable.SubtotalGroup
        Dim ss As String = e.Node.FullPath()
        Dim str() As String = ss.Split("\"c)
        Dim t As Foxtable.Table
        ' Only a top-level node filters 库存统计, by the first segment of its backslash-separated
        ' path; deeper nodes leave the filter unchanged.
        Select Case e.Node.Level
            Case 0
                GlobalProperties.Tables("库存统计").Filter = "[产品类别] = '" & Replace(str(0), "'", "''") & "'"

        End Select
        e.Form.Controls("类别信息").Text = e.Node.Text
        CategoryRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] = '" & Replace(e.Node.Text, "'", "''") & "' ", "", 0)
        ' The discount multiplier is scaled by 100, e.g. 0.8 becomes 80 折.
        e.Form.Controls("折扣信息").Text = Val(CategoryRow("折扣")) * 100 & " 折"
        e.Form.Controls("Label4").Text = "*************** [ 添加产品类别 ] ***************"
        e.Form.Controls("产品类别").Enabled = True
        e.Form.Controls("产品类别").Value = ""
        e.Form.Controls("折扣").Value = ""
        e.Form.Controls("增加").Visible = True
        e.Form.Controls("修改信息").Visible = False

        t = GlobalProperties.Tables("库存统计")
        With t
            ' Redraw is suspended while the subtotal groups are rebuilt and resumed before
            ' scrolling.
            .StopRedraw()   '停止刷新表格

            .SubtotalGroups.Clear()    '删除所有分组
            .GroupAboveData = False     '汇总行在数据行下方
            .TreeVisible = false    '不显示树形图
            .SpillNode = True       '显示分隔线

            g = New Foxtable.SubtotalGroup
            g.Aggregate = Foxtable.AggregateEnum.Sum      '总计方式为求总计
            ' GroupOn * forms one group over all rows, giving a single total row that sums the two
            ' quantity columns.
            g.GroupOn = "*"     '所有列都分组
            g.TotalOn = "入库数量,可用数量"  '对入库数量和可用数量列求总计
            g.Caption = "总计:"     '分组标题
            .SubtotalGroups.Add(g)

            .Subtotal(False)    '不对没有汇总列汇总
            .ResumeRedraw()  '重绘表格
            ' Rows.Count(True) is used so the last counted row, the total placed below the data,
            ' is brought into view.
            .ShowCell(.Rows.Count(True) - 1, 0)       '滚动到最后一行
        End With
    End Sub
    Public Sub Click_6a9bc040(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("数据汇总").Open()
    End Sub
    Public Sub AfterLoad_6bb7ae6d(ByVal e As Foxtable.FormEventArgs)
        ' Both tables load only rows whose id is null, so the form opens without the rows that
        ' have an id.
        GlobalProperties.DataTables("库存统计").LoadFilter ="[id] Is NULL"
        GlobalProperties.DataTables("库存统计").Load ()
        GlobalProperties.DataTables("借货记录").LoadFilter ="[id] Is NULL"
        GlobalProperties.DataTables("借货记录").Load ()
        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        DateTimePicker1.Value = DateTime.Today
    End Sub
    Public Sub Click_6e9c8c5c(ByVal e As Foxtable.ControlEventArgs)
        Dim LentCount As Integer
        ' An empty loan table shows zero totals without a message box.
        If GlobalProperties.Tables("借货记录").Rows.Count = 0 Then
            e.Form.Controls("成功").Text = "借出总数量: 0 ,合计: 0 元"
        Else
            ' The sum is assigned to an Integer, so a fractional lent quantity is rounded before
            ' display.
            LentCount = GlobalProperties.DataTables("借货记录").Compute("Sum(借出数量)")
            e.Form.Controls("成功").Text = "合计: " & GlobalProperties.DataTables("借货记录").Compute("Sum(小计)") & " 元"
            MessageBox.Show("借出总数量【 " & LentCount & " 】,总金额:【 " & GlobalProperties.DataTables("借货记录").Compute("Sum(小计)") & " 】元", "借货合计信息提示")
        End If
    End Sub

End Module
