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
                    Host.Start(Path.Combine(Root, "project", "Enterprise.xml"), Data)
                    body()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub, MethodInvoker))
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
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
