' Handles two form buttons: one records a stock-in of a product, the other adds a product
' category. The stock-in handler reads the form fields and stops at the first missing or invalid
' one, showing a warning icon and message. Otherwise it either creates matching rows in 入库记录 and
' 库存统计, or adds the entered quantity to the rows already held for that product ID, then saves and
' resets the form. The category handler checks the name and discount and rejects a name already
' present in 产品类别. It then saves the new row, reloads the table and rebuilds TreeView1 from it.
Option Compare Text
Imports System.Data.OleDb
Imports Foxtable
Imports Foxtable.Util
Imports System.Net.Mail

Partial Public Module UserCode



    '===========================  入库  ==================================================

    Public Sub Click_d8a807e0(ByVal e As Foxtable.ControlEventArgs)
        Dim UserName As String
        Dim ProductID As String
        Dim ProductPrice As String
        Dim ProductName As String
        Dim ProductType As String
        Dim PromotionPrice As String
        Dim Source As String
        Dim NetWeight As String
        Dim RPType As String
        Dim EndDate As String


        ' All values are read as strings before any checks, so each check below tests the text
        ' exactly as the user typed it.
        ProductID = e.Form.Controls("TextBox1").Value
        ProductName = e.Form.Controls("TextBox2").Value
        Source = e.Form.Controls("TextBox3").Value
        NetWeight = e.Form.Controls("TextBox4").Value
        RPType = e.Form.Controls("TextBox5").Value
        ProductType = e.Form.Controls("ComboBox1").Value
        ProductPrice = e.Form.Controls("TextBox6").Value

        UserName = GlobalProperties.Forms("主界面").Controls("姓名").Text
        ' Trim strips any of the listed characters from both ends, not a fixed prefix, so
        ' "登录账号:[abc]" becomes "abc"; a name that itself begins or ends with one of these
        ' characters loses it too.
        UserName = UserName.Trim(New Char() {"登"c, "录"c, "账"c, "号"c, "["c, "]"c, ":"c, " "c})


        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim StartDay As Date = Date.Today
        ' EndDay is three years after today and is only used to reset the picker after a
        ' successful save.
        Dim EndDay As Date = StartDay.AddYears(3)
        Dim RadioButton1 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton1")
        Dim RadioButton2 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton2")
        PromotionPrice = e.Form.Controls("TextBox7").Value
        EndDate = e.Form.Controls("DateTimePicker1").Value

        ' Checks run in form order and return at the first empty field, so the user sees one
        ' message at a time in 信息提示 next to the PictureBox16 warning icon.
        If ProductID = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入产品编号,不能为空!"
            Return
        End If

        If ProductName = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入产品名称,不能为空!"
            Return
        End If

        If Source = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入产品来源,不能为空!"
            Return
        End If

        If NetWeight = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入产品净重量(克),不能为空!"
            Return
        End If

        If RPType = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入产品RP类别,不能为空!"
            Return
        End If

        If ProductPrice = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入零售单价,不能为空!"
            Return
        ElseIf RadioButton1.Checked = True AndAlso PromotionPrice = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入促销单价,不能为空!"
            Return
        End If

        If e.Form.Controls("数量").Value = "" Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请输入入库数量,不能为空!"
            Return
        End If

        ' The expiry date must be strictly later than today: picking today itself fails the second
        ' test, because StartDay >= Value is then true.
        If EndDate Is Nothing Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "请选择有效日期,不能为空!"
            Return

        ElseIf StartDay >= DateTimePicker1.Value Then
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\32 (48).png")
            e.Form.Controls("信息提示").Text = "有效日期必须大于当天日期!!"
            Return


        End If



        ' PictureBox3 visibility picks the path: when hidden, a new product gets fresh rows; when
        ' visible, the existing rows found by product ID are updated.
        If e.Form.Controls("PictureBox3").Visible = False Then
            Dim NewInRecord As DataRow = GlobalProperties.DataTables("入库记录").AddNew(1)
            NewInRecord("入库日期") = Date.Today
            If RadioButton1.Checked = True Then
                NewInRecord("促销") = True
                NewInRecord("促销单价") = PromotionPrice
            Else
                NewInRecord("促销") = False
                NewInRecord("促销单价") = 0
            End If
            NewInRecord("产品编号") = ProductID
            NewInRecord("产品名称") = ProductName
            NewInRecord("产品类别") = ProductType
            NewInRecord("销售单价") = ProductPrice
            NewInRecord("入库单价") = ProductPrice
            ' Val reads the leading number of the text and gives 0 if there is none, so "12abc"
            ' counts as 12 and "abc" as 0.
            NewInRecord("入库数量") = Val(e.Form.Controls("数量").Value)
            ' The total uses the retail price, which is also stored as 入库单价; for example, quantity
            ' 5 at price 3.5 gives 17.5.
            NewInRecord("总金额") = Val(e.Form.Controls("数量").Value) * Val(ProductPrice)
            NewInRecord("RP使用") = RPType
            NewInRecord("来源") = Source
            NewInRecord("净重") = NetWeight
            NewInRecord("到期日期") = EndDate
            NewInRecord("经手人") = UserName

            ' The stock summary row starts with the entered quantity as received, available and
            ' remaining, and every sale, expiry, loss and lending counter set to 0.
            Dim NewSaveRecord As DataRow = GlobalProperties.DataTables("库存统计").AddNew(1)
            NewSaveRecord("入库日期") = Date.Today
            If RadioButton1.Checked = True Then
                NewSaveRecord("促销") = True
                NewSaveRecord("促销单价") = PromotionPrice
            Else
                NewSaveRecord("促销") = False
                NewSaveRecord("促销单价") = 0
            End If
            NewSaveRecord("产品编号") = ProductID
            NewSaveRecord("产品名称") = ProductName
            NewSaveRecord("产品类别") = ProductType
            NewSaveRecord("销售单价") = ProductPrice
            NewSaveRecord("入库数量") = Val(e.Form.Controls("数量").Value)
            NewSaveRecord("可用数量") = Val(e.Form.Controls("数量").Value)
            NewSaveRecord("剩余数量") = Val(e.Form.Controls("数量").Value)
            NewSaveRecord("销售数量") = 0
            NewSaveRecord("过期数量") = 0
            NewSaveRecord("亏损金额") = 0
            NewSaveRecord("借出数量") = 0
            NewSaveRecord("归还数量") = 0
            NewSaveRecord("未还数量") = 0
            NewSaveRecord("产品押金") = 0
            NewSaveRecord("有效期至") = EndDate


            ' One Save call writes both new rows; it comes before the form is cleared, which
            ' discards the input.
            GlobalProperties.DataTables.Save()

            ' After a new product the whole form is cleared, the category goes back to 日用品, and
            ' the promotion price box is disabled again.
            DateTimePicker1.Value = EndDay
            RadioButton2.Checked = True
            e.Form.Controls("TextBox1").Value = ""
            e.Form.Controls("TextBox2").Value = ""
            e.Form.Controls("ComboBox1").Value = "日用品"
            e.Form.Controls("TextBox3").Value = ""
            e.Form.Controls("TextBox4").Value = ""
            e.Form.Controls("TextBox5").Value = ""
            e.Form.Controls("TextBox6").Value = ""
            e.Form.Controls("数量").Value = ""
            e.Form.Controls("TextBox7").Enabled = False
            e.Form.Controls("TextBox7").Value = ""
            e.Form.Controls("Panel1").Enabled = True
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\Clear Green Button.png")
            e.Form.Controls("信息提示").Text = "产品入库成功!"


        Else
            ' Single quotes in the ID are doubled so the filter literal stays valid, for example
            ' A'B becomes 'A''B'; Find returns the first matching row.
            Dim NewInRecord As DataRow = GlobalProperties.DataTables("入库记录").Find("[产品编号] = '" & ProductID.Replace("'", "''") & "' ", "", 0)
            NewInRecord("入库日期") = Date.Today
            If RadioButton1.Checked = True Then
                NewInRecord("促销") = True
                NewInRecord("促销单价") = PromotionPrice
            Else
                NewInRecord("促销") = False
                NewInRecord("促销单价") = 0
            End If
            NewInRecord("产品名称") = ProductName
            NewInRecord("产品类别") = ProductType
            NewInRecord("销售单价") = ProductPrice
            NewInRecord("入库单价") = ProductPrice
            ' Quantities accumulate: 10 already recorded plus 5 entered gives 15.
            NewInRecord("入库数量") = Val(NewInRecord("入库数量")) + Val(e.Form.Controls("数量").Value)
            ' The total adds only the new batch at the current price, so 100 already recorded plus
            ' 3 × 5 gives 115; earlier batches keep the price they had.
            NewInRecord("总金额") = (Val(ProductPrice) * Val(e.Form.Controls("数量").Value)) + Val(NewInRecord("总金额"))
            NewInRecord("RP使用") = RPType
            NewInRecord("来源") = Source
            NewInRecord("净重") = NetWeight
            NewInRecord("到期日期") = EndDate
            NewInRecord("经手人") = UserName

            ' Loading 库存统计 with a filter on this product makes its row available to the Find
            ' below; the filter is left in place afterwards.
            GlobalProperties.DataTables("库存统计").LoadFilter = " [产品编号] = '" & ProductID.Replace("'", "''") & "'"
            GlobalProperties.DataTables("库存统计").Load(True)

            Dim Record As DataRow = GlobalProperties.DataTables("库存统计").Find("[产品编号] = '" & ProductID.Replace("'", "''") & "' ", "", 0)
            Record("入库日期") = Date.Today
            If RadioButton1.Checked = True Then
                Record("促销") = True
                Record("促销单价") = PromotionPrice
            Else
                Record("促销") = False
                Record("促销单价") = 0
            End If
            Record("产品名称") = ProductName
            Record("产品类别") = ProductType
            Record("销售单价") = ProductPrice
            ' Only received, available and remaining counts grow by the entered quantity; sales,
            ' expiry and lending counters keep their values.
            Record("入库数量") = Val(Record("入库数量")) + Val(e.Form.Controls("数量").Value)
            Record("可用数量") = Val(Record("可用数量")) + Val(e.Form.Controls("数量").Value)
            Record("剩余数量") = Val(Record("剩余数量")) + Val(e.Form.Controls("数量").Value)
            Record("有效期至") = EndDate

            GlobalProperties.DataTables.Save()

            ' After a restock only the product ID is cleared. The other fields keep their values,
            ' the source, weight and RP boxes are disabled, and Button1 replaces Button9.
            DateTimePicker1.Value = EndDay
            RadioButton2.Checked = True
            e.Form.Controls("TextBox1").Value = ""
            e.Form.Controls("Button1").Visible = True
            e.Form.Controls("Button9").Visible = False
            e.Form.Controls("Panel1").Enabled = True
            e.Form.Controls("TextBox1").Enabled = True
            e.Form.Controls("TextBox2").Enabled = True
            e.Form.Controls("TextBox3").Enabled = False
            e.Form.Controls("TextBox4").Enabled = False
            e.Form.Controls("TextBox5").Enabled = False
            e.Form.Controls("ComboBox1").Enabled = True
            e.Form.Controls("TextBox6").Enabled = True
            e.Form.Controls("数量").Enabled = True
            e.Form.Controls("DateTimePicker1").Enabled = True
            Dim Picturebox As Foxtable.WinForm.PictureBox = e.Form.Controls("PictureBox16")
            Picturebox.Image = GlobalProperties.GetImage("Images\Clear Green Button.png")
            e.Form.Controls("信息提示").Text = "产品入库成功!"

        End If

    End Sub

    '==============================================================================================================================
    Public Sub Click_da13c8a8(ByVal e As Foxtable.ControlEventArgs)
        Dim CategoryName As String
        ' Setting e.Cancel on each failure below tells the caller the action did not go through,
        ' alongside the warning box.
        CategoryName = e.Form.Controls("产品类别").Value

        If CategoryName = "" Then
            MessageBox.Show("请输入类别名称,不能留空!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return

        ElseIf e.Form.Controls("折扣").Value = "" Then
            MessageBox.Show("请输入类别折扣,不能留空!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return

        ElseIf e.Form.Controls("折扣").Value <= 0 OrElse e.Form.Controls("折扣").Value >= 1 Then
            MessageBox.Show("类别折扣必须大于 0 小于 1 ", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If

        ' Duplicate names are refused by looking up the escaped name in 产品类别 before any row is
        ' added.
        Dim Record As DataRow = GlobalProperties.DataTables("产品类别").Find("[类别名称] = '" & CategoryName.Replace("'", "''") & "' ", "", 0)
        If Record IsNot Nothing Then
            MessageBox.Show("系统中已存在[ " & CategoryName & " ]的类别名称,不能重复!", "警告", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Return
        End If

        Dim NewRecord As DataRow = GlobalProperties.DataTables("产品类别").AddNew(1)
        NewRecord("类别名称") = CategoryName
        NewRecord("折扣") = e.Form.Controls("折扣").Value
        ' Only 产品类别 is saved here, unlike the stock-in handler, which saves every table.
        GlobalProperties.DataTables("产品类别").Save()

        MessageBox.Show("添加成功!")

        e.Form.Controls("产品类别").Value = ""
        e.Form.Controls("折扣").Value = ""

        ' Clearing the load filter and reloading brings in all categories, so the rebuilt tree
        ' lists every one and not only a filtered subset.
        GlobalProperties.DataTables("产品类别").LoadFilter = ""
        GlobalProperties.DataTables("产品类别").Load(True)

        ' The tree is rebuilt from the 类别名称 column of 产品类别, so the new category shows up straight
        ' after saving.
        e.Form.Controls("TreeView1").BuildTree("产品类别", "类别名称")

    End Sub


End Module
