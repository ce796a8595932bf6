' Handlers for a Foxtable form text box (the prompt asks for a product code) that reset the form's
' product display whenever the box's text changes. Every change sets the detail labels to "未知",
' clears the quantity and cash-received inputs and disables cash entry, so stale values never
' survive an edit. The handlers differ only in whether quantity entry is enabled and whether the
' empty-input error is shown. Entering and leaving the box swap the image shown in PictureBox2.
' Option Compare Text makes string comparisons in this module case-insensitive.
Option Compare Text
Imports Foxtable
Imports Foxtable.Web
Imports Foxtable.Events
Imports System.Windows.Forms

Partial Public Module UserCode

#Region "文本框内容改变时发生"
    ''' <summary>
    ''' Three branches, chosen by the text's length: empty, four or more characters, or one to three
    ''' characters. All three run the same reset of labels and inputs and differ only in the first
    ''' few assignments. For example, "AB" disables quantity and shows no error, "ABCD" enables
    ''' quantity, and "" disables it and shows the error.
    ''' </summary>
    Public Sub TextChanged_4bba0211(ByVal e As Foxtable.ControlEventArgs)
        ' Only the empty case makes PictureBox20 visible and fills 错误提示. The other two branches
        ' hide the picture and clear the error text.
        If e.Sender.Text = "" Then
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

            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            ' Cash received is disabled in every branch, and nothing in this module enables it
            ' again.
            e.Form.Controls("收到现金").Enabled = False

        ElseIf e.Sender.Text.Length >= 4 Then
            e.Form.Controls("数量").Enabled = True
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False
            e.Form.Controls("错误提示").Text = ""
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

            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            e.Form.Controls("收到现金").Enabled = False
        Else
            ' Partial input of one to three characters keeps quantity locked but, unlike the empty
            ' case, shows no error prompt.
            e.Form.Controls("数量").Enabled = False
            e.Form.Controls("提示").Text = ""
            e.Form.Controls("产品提示").Text = ""
            e.Form.Controls("PictureBox20").Visible = False
            e.Form.Controls("错误提示").Text = ""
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

            e.Form.Controls("数量").value = ""
            e.Form.Controls("收到现金").value = ""
            e.Form.Controls("收到现金").Enabled = False
        End If
    End Sub
#End Region

#Region "获得焦点时发生"
    ''' <summary>
    ''' Sets PictureBox2 to the focused-state image. Leave_4bba0211 sets the other image, so the two
    ''' paths must change together to keep the indicator consistent.
    ''' </summary>
    Public Sub Enter_4bba0211(ByVal e As Foxtable.ControlEventArgs)
        Dim obj As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox2")
        obj.Image = GlobalProperties.GetImage("Images\32 (18).png")
    End Sub
#End Region

#Region "失去焦点时发生"
    Public Sub Leave_4bba0211(ByVal e As Foxtable.ControlEventArgs)
        Dim obj As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox2")
        obj.Image = GlobalProperties.GetImage("Images\b (21).png")
    End Sub
#End Region

End Module
