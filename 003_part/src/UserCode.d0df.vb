Option Compare Text
Imports Foxtable
Imports Foxtable.Cells

Partial Public Module UserCode
	''' <summary>
	''' Checks the required fields in order, and the first empty one is reported. If PictureBox17 is
	''' hidden (修改), the whole stock-in record and stock summary are updated. Otherwise (促销 shows
	''' it) only the promotion flag and promotion price change.
	''' </summary>
	Public Sub Click_d0df5c96(ByVal e As Foxtable.ControlEventArgs)
	 ' Every field is read as text, so the checks below test for an empty string, and 零售单价 reaches
	 ' the rows as text.
	 Dim 编号 As String=e.Form.Controls("TextBox1").Value
     Dim 名称 As String=e.Form.Controls("TextBox2").Value
     Dim 来源 As String=e.Form.Controls("TextBox3").Value
     Dim 净重 As String=e.Form.Controls("TextBox4").Value
     Dim RP As String=e.Form.Controls("TextBox5").Value
     Dim 类别 As String=e.Form.Controls("ComboBox1").Value
     Dim 零售单价 As String=e.Form.Controls("TextBox6").Value
     ' 时间范围 is the same DateTimePicker1 that 到期 reads. It is held as a typed control so its Value
     ' can be compared with today and reset after saving.
     Dim 时间范围 As Foxtable.WinForm.DateTimePicker=e.Form.Controls("DateTimePicker1")
     Dim 周期 As Date=Date.Today
     ' After each successful save the date picker is reset to this value, today plus three years,
     ' as the next default expiry.
     Dim 新日期 As Date=周期.AddYears(3)
     Dim 必选 As Foxtable.WinForm.RadioButton=e.Form.Controls("RadioButton1")
     Dim 不选 As Foxtable.WinForm.RadioButton=e.Form.Controls("RadioButton2")
     Dim 促销单价 As String=e.Form.Controls("TextBox7").Value
     Dim 到期 As String=e.Form.Controls("DateTimePicker1").Value
     ' Each failed check shows the warning image and its message, and nothing is written. Unlike
     ' Click_d8a807e0, the 数量 field is not checked, because neither branch here changes
     ' quantities.
     If 编号 = "" Then
     	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入产品编号,不能为空!"
     Elseif 名称 = "" Then
     	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入产品名称,不能为空!"
     Elseif 来源 = "" Then
     	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入产品来源,不能为空!"
    Elseif 净重 = "" Then
     	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入产品净重量(克),不能为空!"
     Elseif RP = "" Then
     	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入产品RP类别,不能为空!"
     Elseif 零售单价 = "" Then
     	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入零售单价,不能为空!"
     Elseif 必选.Checked = True AndAlso 促销单价 = "" Then
       e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请输入促销单价,不能为空!"
     Elseif 到期 Is Nothing Then
       e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="请选择有效日期,不能为空!"
     Elseif (周期 >= 时间范围.Value) Then
    	e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\32 (48).png")
     	e.Form.Controls("信息提示").Text="有效日期必须大于当天日期!!"
		Elseif e.Form.Controls("PictureBox17").Visible = False Then
      Dim Dr As DataRow 
         ' Single quotes in the ID are doubled so the filter string stays intact. The code expects
         ' a row for this ID to be found.
         Dr = DataTables("入库记录").Find("[产品编号] = '"& Replace(编号, "'", "''") &"' ", "", 0) 
         ' Each edit moves the stock-in date to today, not just the first save.
         Dr("入库日期")=Date.Today
         ' Unlike Click_d8a807e0, 促销单价 is stored as typed whether or not the promotion is on, so a
         ' blank price is kept when 不选 is checked.
         If 必选.Checked = True Then     
           Dr("促销") = True       
         Else
            Dr("促销") = False 
        End If
         Dr("产品编号") = 编号    
         Dr("产品名称") = 名称
         Dr("产品类别") = 类别
         Dr("销售单价") = 零售单价
         ' The stock-in unit price is set to the retail price entered.
         Dr("入库单价") = 零售单价
         Dr("促销单价") = 促销单价
         ' This multiplies by the quantity already stored on the row, for example 12.5 × 4 = 50. A
         ' blank price counts as 0 through val.
         dr("总金额")=val(零售单价)*dr("入库数量")
         Dr("RP使用") = RP
         Dr("来源") =来源
         Dr("净重") = 净重
         Dr("到期日期") = 到期
         '库存统计 
        DataTables("库存统计").LoadFilter=" [产品编号] = '"& Replace(编号, "'", "''") &"'" 
        DataTables("库存统计").Load(True)
        Dim dr2 As DataRow
         dr2 = DataTables("库存统计").Find("[产品编号] = '"& Replace(编号, "'", "''") &"' ", "", 0) 
         ' The summary row gets the same descriptive fields, but no quantity or amount columns
         ' change here. 有效期至 mirrors 到期日期 on the stock-in row.
         dr2("入库日期")=Date.Today
         If 必选.Checked = True Then     
           dr2("促销") = True       
         Else
            dr2("促销") = False 
        End If
         
         
         dr2("产品编号") = 编号    
         dr2("产品名称") = 名称
         dr2("产品类别") = 类别
         dr2("销售单价") = 零售单价
         dr2("促销单价") = 促销单价
         dr2("有效期至") = 到期
         ' One save writes the edits to both tables.
         DataTables.Save()
                   
            时间范围.Value=新日期       
            不选.Checked=True
            ' Only TextBox1 is cleared. The other inputs keep the edited values, while their
            ' Enabled state returns to the entry layout below.
            e.Form.Controls("TextBox1").Value=""
            ' Showing Button1 and hiding Button9 restores the same entry layout as the update
            ' branch of Click_d8a807e0.
            e.Form.Controls("Button1").Visible=true
            e.Form.Controls("Button9").Visible=false         
            e.Form.Controls("Panel1").Enabled=true
            e.Form.Controls("TextBox1").Enabled=True
            e.Form.Controls("TextBox2").Enabled=True
            ' Source, net weight and RP stay disabled after saving, while the ID, name, category,
            ' price, quantity and date are enabled again.
            e.Form.Controls("TextBox3").Enabled=False
            e.Form.Controls("TextBox4").Enabled=False
            e.Form.Controls("TextBox5").Enabled=False
            e.Form.Controls("ComboBox1").Enabled=True
            e.Form.Controls("TextBox6").Enabled=True
            e.Form.Controls("数量").Enabled=True
            e.Form.Controls("DateTimePicker1").Enabled=True
            ' The green image with the message marks success, replacing any warning image left by
            ' an earlier failed check.
            e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\Clear Green Button.png")
          e.Form.Controls("信息提示").Text="修改入库信息成功!"
        Else  
            ' In this branch only 促销 and 促销单价 change on both rows. Names, prices and dates keep
            ' their stored values.
            Dim Dr As DataRow 
            ' This row is found by the same quoted filter. Both rows must exist, since their
            ' fields are set without a check.
            Dr = DataTables("入库记录").Find("[产品编号] = '"& Replace(编号, "'", "''") &"' ", "", 0) 
            If 必选.Checked = True Then     
           Dr("促销") = True       
     		Else
            Dr("促销") = False 
       	 End If
            Dr("促销单价") = 促销单价
             
            '库存统计 
        DataTables("库存统计").LoadFilter=" [产品编号] = '"& Replace(编号, "'", "''") &"'" 
        DataTables("库存统计").Load(True)
        Dim dr2 As DataRow
         dr2 = DataTables("库存统计").Find("[产品编号] = '"& Replace(编号, "'", "''") &"' ", "", 0) 
        If 必选.Checked = True Then     
           dr2("促销") = True       
     	Else
            dr2("促销") = False 
       	End If
         dr2("促销单价") = 促销单价
         ' Only the promotion columns were changed, so this save writes just those edits on both
         ' tables.
         DataTables.Save()
        
         
            时间范围.Value=新日期       
            不选.Checked=True
            ' After the reset, RadioButton2 is checked and TextBox7 is empty, so a further
            ' promotion edit starts from no promotion.
            e.Form.Controls("TextBox1").Value=""
            ' Unlike the full edit branch, this one also clears and disables TextBox7.
            e.Form.Controls("TextBox7").Enabled=False
            e.Form.Controls("TextBox7").Value=""
            e.Form.Controls("Button1").Visible=true
            e.Form.Controls("Button9").Visible=false
            e.Form.Controls("Panel1").Enabled=true
            e.Form.Controls("TextBox1").Enabled=True
            e.Form.Controls("TextBox2").Enabled=True
            e.Form.Controls("TextBox3").Enabled=False
            e.Form.Controls("TextBox4").Enabled=False
            e.Form.Controls("TextBox5").Enabled=False
            e.Form.Controls("ComboBox1").Enabled=True
            e.Form.Controls("TextBox6").Enabled=True
            e.Form.Controls("数量").Enabled=True
            e.Form.Controls("DateTimePicker1").Enabled=True
             e.Form.Controls("PictureBox16").Image =Foxtable.GlobalProperties.GetImage("Images\Clear Green Button.png")
          e.Form.Controls("信息提示").Text="修改入库信息成功!"
        End If
    End Sub
End Module
