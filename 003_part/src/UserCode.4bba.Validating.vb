' Checks a product code on a sales form as the code is validated, and fills the form's product
' detail, stock and hint controls from two data tables. The code is looked up first in 入库记录, which
' supplies the name, category, prices and frozen flag. Only if it is found there is it looked up
' in 库存统计, which supplies the available quantity and the promotion flag. Every outcome rewrites
' the same group of controls: empty code, short code, unknown code, no stock, frozen or sellable.
' Option Compare Text makes plain string comparisons in this file case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Runs when the code box validates; e.sender is that box and e.Form is the form that holds
    ''' every control named below.
    ''' </summary>
    Public Sub Validating_4bba0211(ByVal e As Foxtable.ControlEventArgs)
        ' An empty code shows the error icon and the enter-a-code message, and resets every detail
        ' field to 未知.
        If e.sender.Text = "" Then
            e.Form.Controls("数量").Enabled = False
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = True
            e.Form.Controls("错误提示").Text = "请输入产品编号!"
            e.Form.Controls("PictureBox22").Visible = False

            e.Form.Controls("产品名称").Text = "未知"
            e.Form.Controls("产品类别").Text = "未知"
            e.Form.Controls("RP使用").Text = "未知"
            e.Form.Controls("来源").Text = "未知"
            e.Form.Controls("销售单价").Text = "未知"
            e.Form.Controls("折后单价").Text = "未知"
            e.Form.Controls("促销单价").Text = "未知"
            e.Form.Controls("运输补贴").Text = "未知"
            e.Form.Controls("净重").Text = "未知"

            e.Form.Controls("促销单价").Text = "未知"
            e.Form.Controls("出售数量").Text = "未知"
            e.Form.Controls("库存数量").Text = "未知"
            ' Each branch clears the quantity and cash boxes and disables cash, so amounts typed
            ' for a previous product never carry over to a new code.
            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            e.Form.Controls("收到现金").Enabled = False
        ElseIf e.sender.Text.Length >= 4 Then
            ' Only codes of four or more characters are looked up. For example, "A123" is
            ' searched, while "A12" falls to the final Else and only clears the form.
            Dim productCode As String
            productCode = e.sender.Text
            ' Doubling single quotes keeps a code such as AB'1 (sent as AB''1) inside the quoted
            ' literal of the filter expressions below.
            Dim codeFilter As String = productCode.Replace("'", "''")
            Dim stockInRow As Foxtable.DataRow
            Dim stockRow As Foxtable.DataRow
            '查询入库记录库
            Dim stockInTable As Foxtable.DataTable = GlobalProperties.DataTables.Item("入库记录")
            ' Setting LoadFilter before Load(True) reloads the table with rows for this code only,
            ' so the Find below searches freshly loaded data.
            stockInTable.LoadFilter = " [产品编号] = '" + codeFilter + "'"
            stockInTable.Load(True)
            ' Find with an empty sort and index 0 gives the first row matching the code, or
            ' Nothing when there is none, which the next test checks.
            stockInRow = stockInTable.Find("[产品编号] = '" + codeFilter + "' ", "", 0)
            ' A code that is absent from 入库记录 is reported as unknown, and the stock table is not
            ' queried.
            If stockInRow Is Nothing Then
                e.Form.Controls("提示").Text = ""
                e.Form.Controls("PictureBox22").Visible = False
                e.Form.Controls("PictureBox20").Visible = True
                e.Form.Controls("错误提示").Text = "系统中不存在该产品编号,请检查!"
                e.Form.Controls("产品提示").Text = ""
                e.Form.Controls("数量").Enabled = False

                e.Form.Controls("产品名称").Text = "未知"
                e.Form.Controls("产品类别").Text = "未知"
                e.Form.Controls("RP使用").Text = "未知"
                e.Form.Controls("来源").Text = "未知"
                e.Form.Controls("销售单价").Text = "未知"
                e.Form.Controls("折后单价").Text = "未知"
                e.Form.Controls("促销单价").Text = "未知"
                e.Form.Controls("运输补贴").Text = "未知"
                e.Form.Controls("净重").Text = "未知"

                e.Form.Controls("促销单价").Text = "未知"
                e.Form.Controls("出售数量").Text = "未知"
                e.Form.Controls("库存数量").Text = "未知"
                e.Form.Controls("数量").value = ""
                e.Form.Controls("收到现金").value = ""
                e.Form.Controls("收到现金").Enabled = False
            Else
                '查询仓库报表
                Dim stockTable As Foxtable.DataTable = GlobalProperties.DataTables.Item("库存统计")
                ' The same filter-and-reload pattern is applied to the stock summary table, which
                ' holds the available quantity for the code.
                stockTable.LoadFilter = " [产品编号] = '" + codeFilter + "'"
                stockTable.Load(True)
                stockRow = stockTable.Find("[产品编号] = '" + codeFilter + "' ", "", 0)
                '这里查询仓库
                If stockRow.Item("可用数量") = 0 Then
                    e.Form.Controls("提示").Text = ""
                    e.Form.Controls("PictureBox22").Visible = False
                    e.Form.Controls("PictureBox20").Visible = True
                    e.Form.Controls("错误提示").Text = "该产品库存不足,不能销售!"
                    e.Form.Controls("产品提示").Text = ""
                    e.Form.Controls("数量").Enabled = False

                    ' Name and category come from the stock-in row, so the user can still see
                    ' which product was rejected. Prices stay 未知.
                    e.Form.Controls("产品类别").Text = stockInRow.Item("产品类别")
                    e.Form.Controls("产品名称").Text = stockInRow.Item("产品名称")
                    e.Form.Controls("RP使用").Text = "未知"
                    e.Form.Controls("来源").Text = "未知"
                    e.Form.Controls("销售单价").Text = "未知"
                    e.Form.Controls("折后单价").Text = "未知"
                    e.Form.Controls("促销单价").Text = "未知"
                    e.Form.Controls("运输补贴").Text = "未知"
                    e.Form.Controls("净重").Text = "未知"

                    e.Form.Controls("促销单价").Text = "未知"
                    e.Form.Controls("出售数量").Text = "未知"
                    e.Form.Controls("库存数量").Text = stockRow.Item("可用数量")
                    e.Form.Controls("数量").value = ""
                    e.Form.Controls("收到现金").value = ""
                    e.Form.Controls("收到现金").Enabled = False
                ElseIf stockInRow.Item("冻结下架") = True Then
                    e.Form.Controls("提示").Text = ""
                    e.Form.Controls("PictureBox22").Visible = False
                    e.Form.Controls("PictureBox20").Visible = True
                    e.Form.Controls("错误提示").Text = "该产品已被冻结,不能销售!"
                    e.Form.Controls("产品提示").Text = ""
                    e.Form.Controls("数量").Enabled = False

                    e.Form.Controls("产品类别").Text = stockInRow.Item("产品类别")
                    e.Form.Controls("产品名称").Text = stockInRow.Item("产品名称")
                    e.Form.Controls("RP使用").Text = "未知"
                    e.Form.Controls("来源").Text = "未知"
                    e.Form.Controls("销售单价").Text = "未知"
                    e.Form.Controls("折后单价").Text = "未知"
                    e.Form.Controls("促销单价").Text = "未知"
                    e.Form.Controls("运输补贴").Text = "未知"
                    e.Form.Controls("净重").Text = "未知"

                    e.Form.Controls("促销单价").Text = "未知"
                    e.Form.Controls("出售数量").Text = "未知"
                    e.Form.Controls("库存数量").Text = stockRow.Item("可用数量")
                    e.Form.Controls("数量").value = ""
                    e.Form.Controls("收到现金").value = ""
                    e.Form.Controls("收到现金").Enabled = False
                Else
                    ' This is the only path that enables the quantity box, so a quantity can be
                    ' entered only for a product with stock that is not frozen.
                    e.Form.Controls("数量").Enabled = True
                    Dim pic As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox2")
                    pic.Image = GlobalProperties.GetImage("Images\b (21).png")
                    Dim promotionNote As String
                    ' The promotion flag comes from the stock summary row. It controls both the
                    ' promotion icon and the text appended to the stock hint.
                    If stockRow.Item("促销") = True Then
                        promotionNote = "( 促销商品 )"
                        e.Form.Controls("PictureBox22").Visible = True
                    Else
                        promotionNote = ""
                        e.Form.Controls("PictureBox22").Visible = False
                    End If

                    e.Form.Controls("产品名称").Text = stockInRow.Item("产品名称")
                    e.Form.Controls("RP使用").Text = stockInRow.Item("RP使用")
                    e.Form.Controls("来源").Text = stockInRow.Item("来源")
                    e.Form.Controls("产品类别").Text = stockInRow.Item("产品类别")
                    e.Form.Controls("促销单价").Text = "未知"
                    e.Form.Controls("出售数量").Text = "未知"
                    e.Form.Controls("库存数量").Text = stockRow.Item("可用数量")
                    ' The price is shown as text with the 元 unit appended. For example, 25 becomes
                    ' "25 元".
                    e.Form.Controls("销售单价").Text = (stockInRow.Item("销售单价")) & " 元"
                    e.Form.Controls("折后单价").Text = "未知"
                    e.Form.Controls("促销单价").Text = (stockInRow.Item("促销单价")) & " 元"
                    e.Form.Controls("运输补贴").Text = "未知"
                    e.Form.Controls("净重").Text = stockInRow.Item("净重")

                    ' With 12 available and the promotion flag set, this reads "可销售库存: [ 12 ](
                    ' 促销商品 )". Without the promotion flag, the bracketed note is empty.
                    e.Form.Controls("提示").Text = "可销售库存: [ " & (stockRow.Item("可用数量")) & " ]" & promotionNote
                    e.Form.Controls("PictureBox20").Visible = False
                    e.Form.Controls("错误提示").Text = ""
                    ' The product name is framed with stars as the confirmation line. Setting the
                    ' error text to "" just above removes any earlier rejection message.
                    e.Form.Controls("产品提示").Text = ("☆ " & stockInRow.Item("产品名称")) & " ☆"

                    e.Form.Controls("数量").value = ""
                    e.Form.Controls("收到现金").value = ""
                    e.Form.Controls("收到现金").Enabled = False
                End If
            End If
        Else
            ' A code of one to three characters is treated as still being typed. It hides the
            ' error icon and clears every message rather than showing an error.
            e.Form.Controls("数量").Enabled = False
            e.Form.Controls("错误提示").Text = ""
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False
            e.Form.Controls("产品名称").Text = "未知"
            e.Form.Controls("RP使用").Text = "未知"
            e.Form.Controls("来源").Text = "未知"
            e.Form.Controls("销售单价").Text = "未知"
            e.Form.Controls("折后单价").Text = "未知"
            e.Form.Controls("运输补贴").Text = "未知"
            e.Form.Controls("净重").Text = "未知"

            e.Form.Controls("促销单价").Text = "未知"
            e.Form.Controls("出售数量").Text = "未知"
            e.Form.Controls("库存数量").Text = "未知"
            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            e.Form.Controls("收到现金").Enabled = False
        End If
    End Sub

End Module
