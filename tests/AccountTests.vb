' Job 23: accounts and rights on 系统设置.
Public Class AccountTests
    ''' <summary>
    ''' Joins the texts of the labels 提示 and 成功, so an equality check on Tip() passes only when one
    ''' of the two holds the expected message and the other is empty.
    ''' </summary>
    Private Shared Function Tip() As String
        Return C("系统设置", "提示").Text & C("系统设置", "成功").Text
    End Function

    ''' <summary>
    ''' Stores a second account, clerk, with password MD5Encrypt("1"), 账号状态 True, 用户状态 False and the
    ''' 产品销售 right only. It then logs in with Login's defaults and clicks Button9 on 主界面, which
    ''' every test that calls this expects to leave 系统设置 open with clerk selectable in TreeView1.
    ''' </summary>
    Private Shared Sub OpenSettings()
        AddRow("账户管理", "用户账号", "clerk", "用户姓名", "店员", "用户密码", EncryptFunction.MD5Encrypt("1"), "账号状态", True, "用户状态", False, "产品销售", True)
        Login()
        Click("主界面", "Button9")
    End Sub

    <Fact>
    Public Sub AddAccountChecksThenItLogsInWithItsRights()
        Ui.Run(
            Sub()
                Login()
                Click("主界面", "Button9")
                ' One top-level node before any account is added and two after bob succeeds, so
                ' the tree is expected to gain one node per stored account.
                Assert.Equal(1, DirectCast(C("系统设置", "TreeView1").BaseControl, TreeView).Nodes.Count)
                ' Each case is "account|name|password|repeat|expected message". The cases run from
                ' all empty to fully valid, so each check is reached only once the earlier fields
                ' pass. For example, "bob||||" gets past the account check and fails on the empty
                ' name, and admin fails only because that account already exists.
                For Each x In {"||||请输入登录账号,只能为数字或小写英文字母!", "bob||||请输入用户名称,只能输入中文!", "bob|鲍勃|||请输入两次密码,不能留空!",
                               "bob|鲍勃|11|12|两次密码输入不一致,请重新输入!", "admin|鲍勃|11|11|系统中已存在该登录账号,不能重复!", "bob|鲍勃|11|11|恭喜你! 增加用户成功!"}
                    Dim p = x.Split("|"c)
                    C("系统设置", "登录账号").Text = p(0)
                    C("系统设置", "用户名称").Text = p(1)
                    C("系统设置", "登录密码").Text = p(2)
                    C("系统设置", "重复密码").Text = p(3)
                    ' Both rights are ticked on every try, and only the last try stores a row, so
                    ' bob should hold True for both.
                    C("系统设置", "库存查询").Checked = True
                    C("系统设置", "商品入库").Checked = True
                    Click("系统设置", "增加")
                    Assert.Equal(p(4), Messages.Last())
                Next
                Assert.Equal(2, DirectCast(C("系统设置", "TreeView1").BaseControl, TreeView).Nodes.Count)
                Dim bob = Stored("账户管理").Select("[用户账号] = 'bob'")(0)
                ' Order: name, hashed password, 账号状态 True, 用户状态 False, then 库存查询, 销售明细 and 商品入库
                ' True and 产品销售 False. 销售明细 is never ticked by this test, yet it is expected to be
                ' True.
                Assert.Equal({"鲍勃", EncryptFunction.MD5Encrypt("11"), True, False, True, True, True, False}, {bob("用户姓名"), bob("用户密码"), bob("账号状态"), bob("用户状态"), bob("库存查询"), bob("销售明细"), bob("商品入库"), bob("产品销售")})
                Restart()
                Login("bob", "11")
                ' After a restart, bob's stored rights decide the buttons: Button9, which opened
                ' 系统设置 above, and GroupBox1 are expected disabled for him.
                Assert.True(Forms("主界面").Opened)
                Assert.Equal({True, True, True, False, False}, {C("主界面", "Button1").Enabled, C("主界面", "Button2").Enabled, C("主界面", "Button4").Enabled, C("主界面", "Button9").Enabled, C("主界面", "GroupBox1").Enabled})
            End Sub)
    End Sub

    <Fact>
    Public Sub EditRightsAndClear()
        Ui.Run(
            Sub()
                OpenSettings()
                SelectNode("系统设置", "TreeView1", "clerk")
                ' Two accounts are stored, yet only one data row of 账户管理 is expected to be shown
                ' once clerk is selected.
                Assert.Equal(1, Tables("账户管理").Rows.Count)
                Click("系统设置", "修改权限")
                Assert.Equal({"clerk", "店员"}, {C("系统设置", "登录账号").Text, C("系统设置", "用户名称").Text})
                Assert.True(C("系统设置", "产品销售").Checked)
                Assert.False(C("系统设置", "登录账号").Enabled)
                Assert.True(C("系统设置", "修改").Visible)
                C("系统设置", "产品销售").Checked = False
                ' The right changes take effect only after 修改 is clicked. They are read back from
                ' the stored row, not from the check boxes.
                C("系统设置", "系统设置").Checked = True
                Click("系统设置", "修改")
                Assert.Equal("恭喜你! 修改[ clerk ] 的用户权限成功,下次登录生效!", Tip())
                Dim clerk = Stored("账户管理").Select("[用户账号] = 'clerk'")(0)
                Assert.Equal({False, True}, {clerk("产品销售"), clerk("系统设置")})
                ' 清空 is expected to undo the edit mode of 修改权限: fields emptied, 增加 shown, 修改
                ' hidden and the account box enabled again.
                Click("系统设置", "修改权限")
                Click("系统设置", "清空")
                Assert.Equal({"", False, True, False}, {C("系统设置", "登录账号").Text, C("系统设置", "系统设置").Checked, C("系统设置", "增加").Visible, C("系统设置", "修改").Visible})
                Assert.True(C("系统设置", "登录账号").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub DeleteAndLockAreBlockedWhileLoggedIn()
        Ui.Run(
            Sub()
                OpenSettings()
                ' Login() logged in as admin, so deleting or locking admin is refused with a
                ' message, and nothing is stored.
                SelectNode("系统设置", "TreeView1", "admin")
                Click("系统设置", "删除")
                Assert.Equal("用户[ admin ]正处于登录状态,系统禁止删除!", Tip())
                Click("系统设置", "锁定")
                Assert.Equal("用户[ admin ]正处于登录操作状态,系统禁止锁定操作!", Tip())
                SelectNode("系统设置", "TreeView1", "clerk")
                Click("系统设置", "锁定")
                Assert.Equal("锁定(禁止)[ clerk ] 用户成功,现在不能正常使用!", Tip())
                Assert.Equal(False, Stored("账户管理").Select("[用户账号] = 'clerk'")(0)("账号状态"))
                ' A second 锁定 on the same account toggles 账号状态 back to True.
                Click("系统设置", "锁定")
                Assert.Equal("解除用户[ clerk ]锁定成功,现在可以正常使用!", Tip())
                Assert.Equal(True, Stored("账户管理").Select("[用户账号] = 'clerk'")(0)("账号状态"))
                ' The queued Cancel is expected to answer the delete's confirmation, so both rows
                ' stay. The next delete has no queued answer and is expected to remove clerk.
                Answers.Enqueue(DialogResult.Cancel)
                Click("系统设置", "删除")
                Assert.Equal(2, Stored("账户管理").Rows.Count)
                Click("系统设置", "删除")
                Assert.Equal("删除用户成功!", Tip())
                Assert.Equal(1, Stored("账户管理").Rows.Count)
                Assert.Equal(1, DirectCast(C("系统设置", "TreeView1").BaseControl, TreeView).Nodes.Count)
                ' After the deletion no account is selected, so a further delete only prompts for
                ' a selection.
                Click("系统设置", "删除")
                Assert.Equal("请先选择要删除的用户!", Tip())
            End Sub)
    End Sub

    <Fact>
    Public Sub ResetNameAndPasswordAreStored()
        Ui.Run(
            Sub()
                OpenSettings()
                SelectNode("系统设置", "TreeView1", "clerk")
                Click("系统设置", "重置密码")
                Assert.Equal("已为用户[ clerk ]的登陆密码重置为 123456 !", Tip())
                Assert.Equal(EncryptFunction.MD5Encrypt("123456"), Stored("账户管理").Select("[用户账号] = 'clerk'")(0)("用户密码"))
                Click("系统设置", "修改用户名")
                Assert.Equal({"clerk", "店员"}, {C("系统设置", "账号").Text, C("系统设置", "原用户名").Text})
                Assert.False(C("系统设置", "Panel1").Enabled)
                Click("系统设置", "提交")
                Assert.Equal("请输入新用户名,必须为中文且不能为空!", Tip())
                C("系统设置", "新用户名").Text = "收银员"
                Click("系统设置", "提交")
                Assert.Equal("输入新用户名修改成功!", Tip())
                Assert.Equal("收银员", Stored("账户管理").Select("[用户账号] = 'clerk'")(0)("用户姓名"))
                Click("系统设置", "修改密码")
                Click("系统设置", "提交")
                Assert.Equal("请输入新密码,最多8位数字,且不能为空!", Tip())
                ' 原密码 and 新密码 act as the new password and its repeat. "2468" is accepted although
                ' the stored password is 123456 after the reset, and the later login with "2468"
                ' proves it was stored.
                C("系统设置", "原密码").Text = "2468"
                C("系统设置", "新密码").Text = "2469"
                Click("系统设置", "提交")
                Assert.Equal("两次密码输入不一致,请重新输入!", Tip())
                C("系统设置", "新密码").Text = "2468"
                Click("系统设置", "提交")
                Assert.Equal("密码修改成功,请牢记!", Tip())
                Click("系统设置", "修改密码")
                Click("系统设置", "取消")
                ' 取消 is expected to leave no account in the fields (账号 shows 未知), disable
                ' GroupBox4 and enable Panel1 again, which 修改用户名 had disabled.
                Assert.Equal({"未知", False, True}, {C("系统设置", "账号").Text, C("系统设置", "GroupBox4").Enabled, C("系统设置", "Panel1").Enabled})
                Restart()
                Login("clerk", "2468")
                Assert.True(Forms("主界面").Opened)
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitAfterResettingAnotherPasswordLogsOut()
        Ui.Run(
            Sub()
                OpenSettings()
                SelectNode("系统设置", "TreeView1", "clerk")
                Click("系统设置", "重置密码")
                ' OK answers the exit prompt. The host is then expected to end with admin's 用户状态
                ' stored as False.
                Answers.Enqueue(DialogResult.OK)
                Click("主界面", "退出")
                Assert.True(Host.Ended)
                Assert.Equal(False, Stored("账户管理").Select("[用户账号] = 'admin'")(0)("用户状态"))
            End Sub)
    End Sub

    <Fact>
    Public Sub KeyFiltersFocusAndClose()
        Ui.Run(
            Sub()
                OpenSettings()
                ' Key returns whether the box accepted the character: the account box takes
                ' lowercase letters only, the name box Chinese only, and the four password boxes
                ' digits only.
                Assert.True(Key("系统设置", "登录账号", "a"c))
                Assert.False(Key("系统设置", "登录账号", "A"c))
                Assert.False(Key("系统设置", "用户名称", "a"c))
                Assert.True(Key("系统设置", "用户名称", "张"c))
                For Each box In {"登录密码", "重复密码", "原密码", "新密码"}
                    Assert.False(Key("系统设置", box, "x"c), box)
                    Assert.True(Key("系统设置", box, "9"c), box)
                Next
                C("系统设置", "提示").Text = "x"
                ' Moving focus to 用户名称 is expected to clear the 提示 text set just above.
                Forms("系统设置").BaseForm.ActiveControl = C("系统设置", "用户名称").BaseControl
                Assert.Equal("", C("系统设置", "提示").Text)
                Click("系统设置", "关闭")
                Assert.False(Forms("系统设置").Opened)
            End Sub)
    End Sub
End Class
