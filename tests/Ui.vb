Imports System.IO
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs each test on one Windows Forms thread, on the real project file and a fresh data folder,
' and answers the message boxes that the handlers show.
Public Module Ui
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private Invoker As Control
    Public Data As String

    Private Sub Answer()
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
            box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            box.Close()
        Next
    End Sub

    ' Starts the project on a fresh data folder, then runs the test body on the forms' thread.
    Public Sub Run(body As Action)
        If Invoker Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(
                Sub()
                    Invoker = New Control()
                    Invoker.CreateControl()
                    Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
                    AddHandler timer.Tick, Sub() Answer()
                    timer.Start()
                    ready.Set()
                    Application.Run()
                End Sub)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ready.WaitOne()
        End If
        Dim failure As Exception = Nothing
        Invoker.Invoke(CType(
            Sub()
                Try
                    Messages.Clear()
                    Answers.Clear()
                    Data = Path.Combine(Path.GetTempPath(), "enterprise-" & Guid.NewGuid().ToString("N"))
                    Restart()
                    body()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub, MethodInvoker))
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ' Starts the program again on the same data folder.
    Public Sub Restart()
        Host.Start(Path.Combine(Root, "project", "Enterprise.xml"), Data)
    End Sub

    Public ReadOnly Property Root As String
        Get
            Dim d = AppDomain.CurrentDomain.BaseDirectory
            Do Until File.Exists(Path.Combine(d, "Enterprise.sln"))
                d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            Return d
        End Get
    End Property

    ' The control of a project form.
    Public Function C(form As String, control As String) As Object
        Return GlobalProperties.Forms(form).Controls(control)
    End Function

    Public Sub Click(form As String, control As String)
        C(form, control).PerformClick()
    End Sub

    ' Types into a control as a user would: focus it, set the text, then leave it (Enter,
    ' TextChanged, Leave and Validating run).
    Public Sub Type(form As String, control As String, text As String)
        Dim box = C(form, control)
        Forms(form).BaseForm.Activate()
        Forms(form).BaseForm.ActiveControl = box.BaseControl
        box.Text = text
        Forms(form).BaseForm.SelectNextControl(box.BaseControl, True, True, True, True)
    End Sub

    ' A product in 入库记录 and 库存统计: code, category, price, promotion price, available count.
    Public Sub AddProduct(code As String, Optional available As Integer = 10, Optional promoted As Boolean = False, Optional frozen As Boolean = False)
        AddRow("入库记录", "产品编号", code, "产品名称", "毛巾" & code, "产品类别", "日用品", "销售单价", 20, "促销单价", 15, "入库单价", 20, "促销", promoted, "入库数量", available, "总金额", 20 * available,
               "RP使用", "否", "来源", "本地", "净重", 10, "入库日期", Date.Today, "到期日期", Date.Today.AddYears(1), "冻结下架", frozen, "经手人", "admin")
        AddRow("库存统计", "产品编号", code, "产品名称", "毛巾" & code, "产品类别", "日用品", "销售单价", 20, "促销单价", 15, "促销", promoted, "入库日期", Date.Today, "入库数量", available,
               "销售数量", 0, "剩余数量", available, "可用数量", available, "借出数量", 0, "归还数量", 0, "未还数量", 0, "产品押金", 0, "有效期至", Date.Today.AddYears(1), "冻结下架", frozen)
    End Sub

    ' Presses a key in a control; True when the form's handler let it through.
    Public Function Key(form As String, control As String, ch As Char) As Boolean
        Dim args As New KeyPressEventArgs(ch)
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C(form, control).BaseControl, {args})
        Return Not args.Handled
    End Function

    ' Selects a tree node by its path ("a\b").
    Public Sub SelectNode(form As String, control As String, path As String)
        Dim nodes = DirectCast(C(form, control).BaseControl, TreeView).Nodes
        Dim node As TreeNode = Nothing
        For Each part In path.Split("\"c)
            node = nodes(part)
            nodes = node.Nodes
        Next
        DirectCast(C(form, control).BaseControl, TreeView).SelectedNode = node
    End Sub

    ' The rows stored in a table's file.
    Public Function Stored(table As String) As System.Data.DataTable
        Dim t As New System.Data.DataTable()
        t.ReadXml(Path.Combine(Data, table & ".xml"))
        Return t
    End Function

    ' Adds a row to a table and stores it: "col", value, "col", value ...
    Public Function AddRow(table As String, ParamArray values() As Object) As Foxtable.DataRow
        Dim r = DataTables(table).AddNew()
        For i = 0 To values.Length - 1 Step 2
            r(values(i)) = values(i + 1)
        Next
        DataTables(table).Save()
        Return r
    End Function

    ' Logs in as admin on 登录.
    Public Sub Login(Optional account As String = "admin", Optional password As String = "123456")
        C("登录", "账号1").Text = account
        C("登录", "密码1").Text = password
        Click("登录", "登录")
    End Sub
End Module
