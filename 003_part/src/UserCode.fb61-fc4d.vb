' Runs a product-sale form: when the product-code box is validated, its code is looked up in 入库记录
' and the form is filled from the first matching row, or reset to defaults. Keystrokes into that
' box are filtered and upper-cased. A submit button appends a 销售数据 row, lowers the 库存统计 counters
' for the product and clears the form for the next sale. The submit handler reads the current 入库记录
' row, which the validate handler has just reloaded for the entered code, so validation is
' expected to run before submitting.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode  '不要改变这一行

    ''' <summary>
    ''' Codes shorter than four characters skip the lookup and get the same reset as a code with no
    ''' stock-in record.
    ''' </summary>
    Public Sub Validating_fb615de1(ByVal e As Foxtable.ControlEventArgs)
        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        e.Form.Controls("PictureBox17").Visible = False
        Dim currentDate As Date = Date.Today   '设定初始时间
        ' New products default to an expiry three years out, so a sale on the 10th of a month
        ' defaults to the 10th of the same month three years later.
        Dim defaultExpiry As Date = currentDate.AddYears(3)
        Dim b1 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton1")
        Dim b2 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton2")
        If e.Sender.Text.Length >= 4 Then
            Dim productCode As String = e.Sender.Text
            ' Doubling single quotes keeps the filter literal intact, so a code typed as A'B is
            ' sent as A''B; only this code's rows are loaded.
            GlobalProperties.DataTables("入库记录").LoadFilter = " [产品编号] = '" & productCode.Replace("'", "''") & "'"
            GlobalProperties.DataTables("入库记录").Load(True)
            ' Find with no sort and index 0 gives the first matching row, or Nothing when the code
            ' is absent.
            Dim dr = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & productCode.Replace("'", "''") & "' ", "", 0)
            If dr IsNot Nothing Then
                e.Form.Controls("Button1").Visible = True
                e.Form.Controls("PictureBox3").Visible = True

                ' The promotion flag picks the radio button and decides whether the promo price
                ' box TextBox7 is editable and filled.
                If dr("促销") = True Then
                    b1.Checked = True
                    e.Form.Controls("TextBox7").Enabled = True
                    e.Form.Controls("TextBox7").Value = dr("促销单价")
                Else
                    b2.Checked = True
                    e.Form.Controls("TextBox7").Enabled = False
                    e.Form.Controls("TextBox7").Value = ""
                End If
                e.Form.Controls("TextBox2").Value = dr("产品名称")
                e.Form.Controls("ComboBox1").Value = dr("产品类别")
                e.Form.Controls("TextBox3").Value = dr("来源")
                e.Form.Controls("TextBox4").Value = dr("净重")
                e.Form.Controls("TextBox5").Value = dr("RP使用")
                e.Form.Controls("TextBox6").Value = dr("销售单价")
                e.Form.Controls("DateTimePicker1").Value = dr("到期日期")
            Else
                ' Button1 is made visible in every branch; only PictureBox3 tells a found product
                ' from an unknown one.
                e.Form.Controls("Button1").Visible = True
                e.Form.Controls("PictureBox3").Visible = False
                DateTimePicker1.Value = defaultExpiry
                b2.Checked = True
                e.Form.Controls("TextBox2").Value = ""
                e.Form.Controls("TextBox3").Value = "未知"
                e.Form.Controls("TextBox4").Value = "10"
                e.Form.Controls("TextBox5").Value = "未知"
                e.Form.Controls("TextBox6").Value = ""
                e.Form.Controls("数量").Value = ""
                e.Form.Controls("TextBox7").Enabled = False
                e.Form.Controls("TextBox7").Value = ""
            End If
        Else
            ' These resets duplicate the not-found branch above, so a change to the defaults has
            ' to be made in both places.
            e.Form.Controls("Button1").Visible = True
            e.Form.Controls("PictureBox3").Visible = False
            DateTimePicker1.Value = defaultExpiry
            b2.Checked = True
            e.Form.Controls("TextBox2").Value = ""
            e.Form.Controls("TextBox3").Value = "未知"
            e.Form.Controls("TextBox4").Value = "10"
            e.Form.Controls("TextBox5").Value = "未知"
            e.Form.Controls("TextBox6").Value = ""
            e.Form.Controls("数量").Value = ""
            e.Form.Controls("TextBox7").Enabled = False
            e.Form.Controls("TextBox7").Value = ""
        End If
    End Sub


    ''' <summary>
    ''' A lowercase key is cancelled and its uppercase form inserted at the caret instead, so typing
    ''' "a" yields "A"; punctuation and symbols are dropped, while digits, uppercase letters and
    ''' control keys pass through unchanged.
    ''' </summary>
    Public Sub KeyPress_fb615de1(ByVal e As Foxtable.ControlKeyPressEventArgs)
        If Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) Then
            e.Cancel = True
        ElseIf Char.IsLower(e.KeyChar) Then
            e.Cancel = True
            e.Sender.SelectedText = e.KeyChar.ToUpper
        End If
    End Sub

    Public Sub Click_fc4d76a9(ByVal e As Foxtable.ControlEventArgs)

        Dim productCode As String = e.Form.Controls("产品编号").Text
        Dim category As String = e.Form.Controls("产品类别").Text
        Dim productName As String
        Dim promoPrice As String
        Dim netWeight As String
        Dim customerType As String
        Dim source As String
        Dim rpUsage As String
        Dim shippingSubsidy As String
        ' Quantity is converted implicitly to Integer from the control's value, so an empty box
        ' here can raise a conversion error.
        Dim quantity As Integer = e.Form.Controls("数量").Value
        Dim cashReceived As String = e.Form.Controls("收到现金").Value
        Dim unitPrice As String
        Dim saleDate As String = e.Form.Controls("DateTimePicker1").Value
        customerType = e.Form.Controls("客户类型").Value
        productName = GlobalProperties.Tables("入库记录").Current("产品名称")
        rpUsage = e.Form.Controls("RP使用").Text
        source = e.Form.Controls("来源").Text
        netWeight = e.Form.Controls("净重").Text
        shippingSubsidy = e.Form.Controls("运输补贴").Text
        ' Trim strips spaces and the 元 unit only at the ends, e.g. " 12元" becomes "12".
        shippingSubsidy = shippingSubsidy.Trim(New Char() {" ", "元"})
        unitPrice = e.Form.Controls("销售单价").Text
        unitPrice = unitPrice.Trim(New Char() {" ", "元"})
        promoPrice = e.Form.Controls("促销单价").Text
        promoPrice = promoPrice.Trim(New Char() {" ", "元"})
        Dim discountedPrice As String = e.Form.Controls("折后单价").Text
        discountedPrice = discountedPrice.Trim(New Char() {" ", "元"})
        Dim discount As String = e.Form.Controls("已优惠").Text
        discount = discount.Trim(New Char() {" ", "元"})
        Dim totalAmount As String = e.Form.Controls("总金额").Text
        totalAmount = totalAmount.Trim(New Char() {" ", "元"})
        ' Only the sale date is checked before writing; other fields are stored as they are.
        If saleDate = "" Then
            System.Windows.Forms.MessageBox.Show("请选择销售日期,不能为空!", "错误提示")
            Exit Sub
        Else
            Dim dr = GlobalProperties.DataTables("销售数据").AddNew(1)
            dr("产品编号") = productCode
            dr("产品名称") = productName
            dr("产品类别") = category
            dr("销售日期") = saleDate
            dr("数量") = quantity
            dr("客户类别") = customerType
            dr("RP使用") = rpUsage
            dr("来源") = source
            dr("净重") = netWeight
            dr("运输补贴") = shippingSubsidy
            dr("折后单价") = discountedPrice
            dr("单价") = unitPrice
            dr("应收金额") = totalAmount
            dr("实收金额") = cashReceived
            dr("已优惠") = discount
            dr("促销单价") = promoPrice
            ' Val reads a leading number, so any non-numeric text gives 0; both amounts are
            ' rounded to one decimal first, e.g. cash 100 and total 98.76 give 100.0 minus 98.8,
            ' about 1.2.
            dr("收入差异") = CDbl(Format(Val(cashReceived), "0.0")) - CDbl(Format(Val(totalAmount), "0.0"))
            ' The promotion flag is copied from the current 入库记录 row, not from the radio buttons
            ' on the form.
            If GlobalProperties.Tables("入库记录").Current("促销") = True Then
                dr("促销") = True
            Else
                dr("促销") = False
            End If
            ' The stock row is found with the same quote escaping; if no row matches, ts is
            ' Nothing and the counter updates fail.
            Dim ts = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & productCode.Replace("'", "''") & "' ", "", 0)
            ts("销售数量") = ts("销售数量") + quantity
            ts("剩余数量") = ts("剩余数量") - quantity
            ts("可用数量") = ts("可用数量") - quantity
            ' Saving persists both the new sale row and the adjusted stock counters together.
            GlobalProperties.DataTables.Save()
            ' After saving, the inputs are cleared and the summary labels are set back to 未知,
            ' ready for the next sale.
            e.Form.Controls("产品编号").Value = ""
            e.Form.Controls("数量").Enabled = False
            e.Form.Controls("折后单价").Text = "未知"
            e.Form.Controls("运输补贴").Text = "未知"
            e.Form.Controls("出售数量").Text = "未知"
            e.Form.Controls("库存数量").Text = "未知"
            e.Form.Controls("总金额").Text = "未知"
            e.Form.Controls("已优惠").Text = "未知"
            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            e.Form.Controls("错误提示").Text = "销售数据提交成功"
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False
        End If
    End Sub
End Module
