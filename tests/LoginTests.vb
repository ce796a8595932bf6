' Jobs 1-4: start, login, main load, exit and close guards.
Public Class LoginTests
    <Fact>
    Public Sub StartShowsLoginAndLoginOpensMain()
        Ui.Run(
            Sub()
                ' Restart shows the login form first. A successful login then closes it, opens 主界面
                ' with no messages, and stores 用户状态 True for admin.
                AddProduct("A001")
                Restart()
                Assert.True(Forms("登录").Opened)
                Login()
                Assert.Empty(Messages)
                Assert.False(Forms("登录").Opened)
                Assert.True(Forms("主界面").Opened)
                Assert.False(Host.Ended)
                Assert.Equal("登录账号: [admin]", C("主界面", "姓名").Text)
                ' The date label concatenates Date.Today with the current culture's default
                ' date-to-string conversion.
                Assert.Equal("登录日期: " & Date.Today, C("主界面", "日期").Text)
                Assert.True(C("主界面", "Button4").Enabled)
                Assert.Equal(True, Stored("账户管理").Select("[用户账号] = 'admin'")(0)("用户状态"))
            End Sub)
    End Sub

    <Theory>
    <InlineData("", "123456", "", "请输入您的登录账号!")>
    <InlineData("admin", "", "", "请输入您的登录密码!")>
    <InlineData("nobody", "123456", "", "登陆账号和密码不一致!")>
    <InlineData("admin", "654321", "", "登陆账号和密码不一致!")>
    <InlineData("admin", "123456", "用户状态", "该账号已经登陆,不能重复登陆!")>
    <InlineData("admin", "123456", "账号状态", "该账号已经被锁定,禁止登录!")>
    Public Sub LoginChecksRefuse(account As String, password As String, flip As String, message As String)
        Ui.Run(
            Sub()
                ' flip names a Boolean column of admin's 账户管理 row that is inverted before login.
                ' Setting 用户状态 makes admin look already logged in. Clearing 账号状态 makes the account
                ' locked. An empty flip leaves the row as seeded.
                If flip <> "" Then
                    Dim admin = DataTables("账户管理").Find("[用户账号] = 'admin'")
                    admin(flip) = Not admin(flip)
                    DataTables("账户管理").Save()
                End If
                Login(account, password)
                ' Each refusal adds exactly one message and keeps the login form open without
                ' opening 主界面.
                Assert.Equal({message}, Messages)
                Assert.True(Forms("登录").Opened)
                Assert.False(Forms("主界面").Opened)
            End Sub)
    End Sub

    <Fact>
    Public Sub MissingRightDisablesItsButtons()
        Ui.Run(
            Sub()
                ' clerk's stored password is EncryptFunction.MD5Encrypt("1"), and the login passes
                ' the plain "1". Only the 产品销售 and 销售明细 rights are set.
                AddRow("账户管理", "用户账号", "clerk", "用户密码", EncryptFunction.MD5Encrypt("1"), "账号状态", True, "用户状态", False, "产品销售", True, "销售明细", True)
                Login("clerk", "1")
                Assert.True(C("主界面", "GroupBox1").Enabled)
                Assert.True(C("主界面", "Button1").Enabled)
                ' Each listed button must be disabled for clerk. The button name is passed as the
                ' assertion's user message so a failure shows which one.
                For Each b In {"Button2", "Button3", "Button7", "Button4", "Button5", "Button6", "Button9", "Button10"}
                    Assert.False(C("主界面", b).Enabled, b)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub OverdueLoanAlertOpensOverdueForm()
        Ui.Run(
            Sub()
                ' 张三's loan was due yesterday with 4 outstanding. 李四's is due tomorrow and is not
                ' counted. So the alert reports 4 and the overdue form lists one row.
                AddRow("借货记录", "业主姓名", "张三", "产品编号", "A001", "借出数量", 5, "归还数量", 1, "未还数量", 4, "到期日期", Date.Today.AddDays(-1))
                AddRow("借货记录", "业主姓名", "李四", "产品编号", "A001", "借出数量", 3, "归还数量", 0, "未还数量", 3, "到期日期", Date.Today.AddDays(1))
                Login()
                Assert.Equal({"系统检测到到期未还货的商品数 4 个,请处理"}, Messages)
                Assert.True(Forms("未还货").Opened)
                Assert.Equal(1, Tables("借货记录").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitConfirmedStoresLoggedOutAndEnds()
        Ui.Run(
            Sub()
                Login()
                ' The queued Cancel answers the first exit confirmation, so 主界面 stays open and
                ' enabled. The second click has no Cancel queued, so it closes the form, ends the
                ' host and stores admin as logged out.
                Answers.Enqueue(DialogResult.Cancel)
                Click("主界面", "退出")
                Assert.True(Forms("主界面").Opened)
                Assert.True(C("主界面", "Panel1").Enabled)
                Click("主界面", "退出")
                Assert.False(Forms("主界面").Opened)
                Assert.True(Host.Ended)
                Assert.Equal(False, Stored("账户管理").Select("[用户账号] = 'admin'")(0)("用户状态"))
            End Sub)
    End Sub

    <Fact>
    Public Sub LoginFormExitEndsOnOkOnly()
        Ui.Run(
            Sub()
                ' The login form's exit follows the same pattern: Cancel keeps it open and the
                ' next click ends the host.
                Answers.Enqueue(DialogResult.Cancel)
                Click("登录", "退出")
                Assert.True(Forms("登录").Opened)
                Click("登录", "退出")
                Assert.False(Forms("登录").Opened)
                Assert.True(Host.Ended)
            End Sub)
    End Sub

    <Fact>
    Public Sub CloseGuardsKeepFormsOpen()
        Ui.Run(
            Sub()
                ' OnKeyDown is protected, so it is invoked through reflection on the login form's
                ' underlying form. The test then checks that Alt+F4 is swallowed by setting
                ' SuppressKeyPress.
                Dim keyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Dim args As New KeyEventArgs(Keys.Alt Or Keys.F4)
                keyDown.Invoke(Forms("登录").BaseForm, {args})
                Assert.True(args.SuppressKeyPress)
                Login()
                ' Closing 主界面 directly is refused. Messages then holds the login form's key-guard
                ' text followed by the main form's close-guard text.
                Forms("主界面").Close()
                Assert.True(Forms("主界面").Opened)
                Assert.Equal({"请勿非法关闭!", "请勿强制关闭!请点击菜单中的【退出】按钮关闭系统!"}, Messages)
            End Sub)
    End Sub
End Class
