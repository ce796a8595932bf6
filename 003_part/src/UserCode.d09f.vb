' Deletes the current loan record after undoing its effect: its quantity and deposit are
' subtracted from the owner's summary row, the product's stock counts are restored, then all
' tables are saved and the status labels updated.
Option Compare Text
Imports Foxtable
Imports Foxtable.Cells

Partial Public Module UserCode
	Public Sub Click_d09f158b(ByVal e As Foxtable.ControlEventArgs)
        Dim 业主 As String
        Dim 产品编号 As String
        Dim dr As DataRow '从库存统计表中查找产品编号
        Dim 借货数量 As String
        Dim 返还押金 As String
        Dim dr2 As DataRow '统计页面
        If Tables("借货记录").Rows.Count=0 Then
        MessageBox.Show("您尚未增加借货记录!","错误提示",MessageBoxButtons.OK,MessageBoxIcon.Error)
            
        Else

        业主=Tables("借货记录").Current("业主姓名")
        产品编号=Tables("借货记录").Current("产品编号")
        借货数量=Tables("借货记录").Current("借出数量")
        返还押金=Tables("借货记录").Current("小计")
        ' Apostrophes are doubled so an owner name containing one stays inside the quoted filter
        ' literal.
        DataTables("借货统计").LoadFilter=" [业主姓名] = '"&Replace(业主, "'", "''")&"'"
        DataTables("借货统计").Load(True)
        dr2 = DataTables("借货统计").Find("[业主姓名] = '"&Replace(业主, "'", "''")&"' ", "", 0) 
         ' Val turns blank or non-numeric text into 0, so 10 lent minus 3 returned leaves 7.
         dr2("借出数量")=val(dr2("借出数量"))-val(借货数量)
         dr2("押金")=val(dr2("押金"))-val(返还押金)
        DataTables("库存统计").LoadFilter=" [产品编号] = '"&Replace(产品编号, "'", "''")&"'"
        DataTables("库存统计").Load(True)
        dr = DataTables("库存统计").Find("[产品编号] = '"&Replace(产品编号, "'", "''")&"' ", "", 0) 
         dr("借出数量")=val(dr("借出数量"))-val(借货数量)
         ' The returned quantity moves back into available and remaining stock and out of lent and
         ' outstanding.
         dr("可用数量")=val(dr("可用数量"))+val(借货数量)
         dr("剩余数量")=val(dr("剩余数量"))+val(借货数量)
         dr("未还数量")=val(dr("未还数量"))-val(借货数量)
         
      
            Tables("借货记录").Current.Delete()
         DataTables.Save()
            e.Form.Controls("成功").Text="删除数据成功!"
            e.Form.Controls("错误").Text=""
       End If
    End Sub
End Module
