'-- GuestBookTests --
' 每项功能一个简短的测试, 经由运行中的网站, 最后一组是三处修正
'-- --
Public Class GuestBookTests
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' One fixture instance serves every test in the class. All tests therefore share one site and
    ''' one database, so each test finds its own messages by a unique title instead of assuming an
    ''' empty list.
    ''' </summary>
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal fixture As SiteFixture)
        Site = fixture
    End Sub

    ''' <summary>
    ''' Each Browser has its own cookie container, so a new one starts without any administrator
    ''' session.
    ''' </summary>
    Private Function NewBrowser() As Browser
        Return New Browser(Site.BaseUrl)
    End Function

    Private Function AdminBrowser() As Browser
        ' The login answer is asserted here so that a failed login stops the test at once, instead
        ' of showing up later as a permission page.
        Dim browser As Browser = NewBrowser()
        Assert.Equal("登陆成功!", browser.Login())
        Return browser
    End Function

    ' 列表中包含该主题的留言表格, 没有时返回 Nothing
    Private Shared Function MessageTable(ByVal html As String, ByVal title As String) As String
        ' The message's title sits inside an <XP> element. Its table is the last "<table" before
        ' that point and ends at the next "</table>", and the returned text leaves out the closing
        ' tag. A title that is not on the page gives Nothing.
        Dim at As Integer = html.IndexOf("<XP>" & title & "</XP>")
        If at < 0 Then Return Nothing
        Dim start As Integer = html.LastIndexOf("<table", at)
        Return html.Substring(start, html.IndexOf("</table>", at) - start)
    End Function

    Private Shared Function MessageId(ByVal html As String, ByVal title As String) As String
        ' The MesID is read from the ShowEdit(this,N) call inside that message's table. Callers
        ' pass a title that is known to be present on the page.
        Return Regex.Match(MessageTable(html, title), "ShowEdit\(this,(\d+)\)").Groups(1).Value
    End Function

    ' 该主题的留言在首页上的 MesID
    Private Shared Function ListedId(ByVal browser As Browser, ByVal title As String) As String
        Return MessageId(browser.GetText("Default.aspx"), title)
    End Function

    Private Shared Function Total(ByVal html As String) As Integer
        ' Reads the total message count from the paging footer. If the footer is missing, the
        ' group value is empty and CInt fails.
        Return CInt(Regex.Match(html, "每页15条　共(\d+)条留言").Groups(1).Value)
    End Function

    Private Shared Function Tables(ByVal html As String) As Integer
        ' Counts message tables by their MainFrame class; a full page should give 15.
        Return Regex.Matches(html, "class=""MainFrame""").Count
    End Function

    <Fact>
    Public Sub ListPagesFifteenNewestFirstPinnedFirst()
        Dim browser As Browser = AdminBrowser()
        ' The starting total is taken first because other tests may already have added messages to
        ' the shared database.
        Dim before As Integer = Total(browser.GetText("Default.aspx"))
        Dim titles As New List(Of String)
        ' Sixteen new messages are one more than a page holds. With newest first, page 1 shows the
        ' 15 newest and the first of the sixteen, titles(0), moves to page 2.
        For i As Integer = 1 To 16
            titles.Add(browser.Sign())
        Next
        Dim page1 As String = browser.GetText("Default.aspx")
        Assert.Equal(before + 16, Total(page1))
        Assert.Equal(15, Tables(page1))
        Assert.Contains("<a href=""?pageNo=2"">2</a>", page1)
        ' titles(15) was signed last, so it must come earlier in the HTML than titles(14).
        Assert.True(page1.IndexOf(titles(15)) < page1.IndexOf(titles(14)))
        Assert.Null(MessageTable(page1, titles(0)))
        Dim page2 As String = browser.GetText("Default.aspx?pageNo=2")
        Assert.NotNull(MessageTable(page2, titles(0)))

        ' Pinning the oldest message should lift it above the newest on page 1. The same toggle
        ' call is then made a second time to unpin it, so the paging seen by other tests is not
        ' changed.
        Dim id As String = MessageId(page2, titles(0))
        browser.GetText("DataSql.aspx?action=TopajaxReturn&ID=" & id)
        Dim pinned As String = browser.GetText("Default.aspx")
        Assert.True(pinned.IndexOf(titles(0)) < pinned.IndexOf(titles(15)))
        browser.GetText("DataSql.aspx?action=TopajaxReturn&ID=" & id)
    End Sub

    <Fact>
    Public Sub SigningSavesAndListsTheMessageAndRefusesAnEmptyName()
        Dim browser As Browser = NewBrowser()
        ' The content holds "<", "&" and a trailing space. The expected cell shows them
        ' HTML-encoded with the space kept, followed by the title that Sign appends.
        Dim title As String = browser.Sign("签名者", "1 < 2 & 内容 ")
        Dim table As String = MessageTable(browser.GetText("Default.aspx"), title)
        Assert.Contains("签名者", table)
        Assert.Contains(">1 &lt; 2 &amp; 内容 " & title & "</td>", table)
        ' Sign sends Face "3", which maps to Public/Face/3.gif. The recorded IP is loopback
        ' because the fixture serves on 127.0.0.1.
        Assert.Contains("Public/Face/3.gif", table)
        Assert.Contains("127.0.0.1", table)

        Dim before As Integer = Total(browser.GetText("Default.aspx"))
        ' An empty Guest field must be refused, and the unchanged total shows that nothing was
        ' saved.
        Dim answer As String = browser.Post("DataSql.aspx?action=New", "Guest", "", "Title", "t", "Content", "c")
        Assert.Contains("用户呢称不能为空", answer)
        Assert.Equal(before, Total(browser.GetText("Default.aspx")))
    End Sub

    <Fact>
    Public Sub LoginRefusesAWrongPasswordAndAcceptsTheRightOne()
        Dim browser As Browser = NewBrowser()
        ' The administration link is missing after the wrong password and present after the right
        ' one. This shows that the cookie session carries the login state.
        Assert.Equal("登陆失败!", browser.Login(password:="654321"))
        Assert.DoesNotContain("后台管理", browser.GetText("Default.aspx"))
        Assert.Equal("登陆成功!", browser.Login())
        Assert.Contains("后台管理", browser.GetText("Default.aspx"))
    End Sub

    <Fact>
    Public Sub LogoutEndsTheAdministratorSession()
        Dim browser As Browser = AdminBrowser()
        ' After logout the page offers the login link again, and admin.aspx answers with the
        ' no-permission text.
        Dim page As String = browser.GetText("DataSql.aspx?action=Logout")
        Assert.Contains("管理登陆", page)
        Assert.DoesNotContain("后台管理", page)
        Assert.StartsWith("你当前没有权限", browser.GetText("admin.aspx"))
    End Sub

    <Fact>
    Public Sub AdminConsoleNeedsLoginThenShowsFramesMenuHelpAndForms()
        ' A fresh browser with no session is refused before the admin browser is tried.
        Assert.StartsWith("你当前没有权限", NewBrowser().GetText("admin.aspx"))
        Dim browser As Browser = AdminBrowser()
        Dim frames As String = browser.GetText("admin.aspx")
        ' The frameset loads Admin.aspx three times, each with a different action. The requests
        ' that follow fetch each frame, then the two forms the menu links to.
        Assert.Contains("<frame src=""Admin.aspx?action=Top"" name=""top""", frames)
        Assert.Contains("<frame src=""Admin.aspx?action=List"" name=""leftFrame""", frames)
        Assert.Contains("<frame src=""Admin.aspx?action=Main"" name=""main""", frames)
        Assert.Contains("欢迎 登陆", browser.GetText("Admin.aspx?action=Top"))
        Dim menu As String = browser.GetText("Admin.aspx?action=List")
        Assert.Contains("<a href=""?action=pass"" target=""main"">修改密码</a>", menu)
        Assert.Contains("<a href=""?action=howShow"" target=""main"">显示控制</a>", menu)
        Assert.Contains("内置管理员帐号(demoadmin,123456)", browser.GetText("Admin.aspx?action=Main"))
        Dim pass As String = browser.GetText("Admin.aspx?action=pass")
        Assert.Contains("action=""DataSql.aspx?action=UserUP""", pass)
        Assert.Contains("name=""Newpass2""", pass)
        Dim show As String = browser.GetText("Admin.aspx?action=howShow")
        Assert.Contains("action=""DataSql.aspx?action=UPShow""", show)
        Assert.Contains("name=""Table""", show)
    End Sub

    <Fact>
    Public Sub EditingChangesTheContentForTheAdministratorOnly()
        Dim browser As Browser = AdminBrowser()
        Dim title As String = browser.Sign()
        Dim id As String = ListedId(browser, title)
        ' A visitor's edit is refused. The administrator's edit returns an empty body, and the
        ' listing then shows only the administrator's text.
        Dim visitor As String = NewBrowser().Post("DataSql.aspx?action=UpajaxContent&ID=" & id, "Content", "游客改的")
        Assert.StartsWith("你当前没有权限", visitor)
        Assert.Equal("", browser.Post("DataSql.aspx?action=UpajaxContent&ID=" & id, "Content", "改过的内容"))
        Dim table As String = MessageTable(browser.GetText("Default.aspx"), title)
        Assert.Contains(">改过的内容</td>", table)
        Assert.DoesNotContain("游客改的", table)
    End Sub

    <Fact>
    Public Sub DeletingRemovesTheMessage()
        Dim browser As Browser = AdminBrowser()
        Dim title As String = browser.Sign()
        Dim id As String = ListedId(browser, title)
        ' Deletion answers with its success text, and afterwards the title's table is gone from
        ' the list.
        Assert.Equal("删除成功!", browser.GetText("DataSql.aspx?action=DelajaxContent&ID=" & id))
        Assert.Null(MessageTable(browser.GetText("Default.aspx"), title))
    End Sub

    <Fact>
    Public Sub ReplyingShowsTheReplyUnderTheMessage()
        Dim browser As Browser = AdminBrowser()
        Dim title As String = browser.Sign()
        Dim id As String = ListedId(browser, title)
        ' The message cell spans one row before the reply and two rows after it, because the reply
        ' adds a row under the message. The reply text is HTML-encoded.
        Assert.Contains("rowspan=1", MessageTable(browser.GetText("Default.aspx"), title))
        browser.Post("DataSql.aspx?action=UpajaxReturn&ID=" & id, "Return", "管理员的回复 1 < 2")
        Dim table As String = MessageTable(browser.GetText("Default.aspx"), title)
        Assert.Contains("<td class=""bottomborder"" colspan=""3"">管理员的回复 1 &lt; 2</td>", table)
        Assert.Contains("rowspan=2", table)
    End Sub

    <Fact>
    Public Sub PinningTogglesAndMarksTheMessage()
        Dim browser As Browser = AdminBrowser()
        Dim title As String = browser.Sign("置顶者")
        Dim id As String = ListedId(browser, title)
        ' The toggle answers with the guest name plus the pinned marker on the first call and the
        ' plain name on the second; the list shows the same state each time.
        Assert.Equal("置顶者<font color=red>(固顶)</font>", browser.GetText("DataSql.aspx?action=TopajaxReturn&ID=" & id))
        Assert.Contains("置顶者<font color=red>(固顶)</font>", MessageTable(browser.GetText("Default.aspx"), title))
        Assert.Equal("置顶者", browser.GetText("DataSql.aspx?action=TopajaxReturn&ID=" & id))
        Assert.DoesNotContain("(固顶)", MessageTable(browser.GetText("Default.aspx"), title))
    End Sub

    <Fact>
    Public Sub LockingTheIpStopsSigningUntilUnlocked()
        Dim browser As Browser = AdminBrowser()
        Dim signed As String = browser.Sign()
        Dim id As String = ListedId(browser, signed)
        ' The lock applies to the message author's IP. That is this client's own loopback address,
        ' so this browser's next posts are refused.
        Assert.Equal("成功锁定!", browser.GetText("DataSql.aspx?action=LocalpajaxReturn&id=" & id))
        Try
            Dim before As Integer = Total(browser.GetText("Default.aspx"))
            ' 第一次以后的拒绝曾在 Mono 下偶尔失效, 所以试三次
            For i As Integer = 1 To 3
                ' Every one of the three attempts must be refused, and the total afterwards must
                ' still match the count taken before them.
                Dim answer As String = browser.Post("DataSql.aspx?action=New", "Guest", "g", "Title", "t", "Content", "c", "Face", "1")
                Assert.Contains("你的IP被禁止!", answer)
            Next
            Assert.Equal(before, Total(browser.GetText("Default.aspx")))
        Finally
            ' The unlock sits in Finally so it runs even when an assertion fails. Otherwise every
            ' later signing test on the shared site would be refused.
            Assert.Equal("开放锁定!", browser.GetText("DataSql.aspx?action=LocalpajaxReturn&id=" & id))
        End Try
        ' Signing works again once the IP is unlocked.
        Dim title As String = browser.Sign()
        Assert.NotNull(MessageTable(browser.GetText("Default.aspx"), title))
    End Sub

    <Fact>
    Public Sub DisplaySettingWritesANumericWidthIntoConfig()
        Dim browser As Browser = AdminBrowser()
        ' Config.xml belongs to this run's copied site. A non-numeric width must leave the file
        ' text exactly as it was.
        Dim config As String = Path.Combine(Site.Site, "Data", "Config.xml")
        Dim before As String = File.ReadAllText(config)
        Assert.Contains("表格宽度必须为数字", browser.Post("DataSql.aspx?action=UPShow", "Table", "宽"))
        Assert.Equal(before, File.ReadAllText(config))
        browser.Post("DataSql.aspx?action=UPShow", "Table", "900")
        Dim doc As New Xml.XmlDocument
        doc.Load(config)
        ' The width is expected in the first child of the Info element.
        Assert.Equal("900", doc.SelectSingleNode("Info").FirstChild.InnerText)
    End Sub

    <Fact>
    Public Sub ChangingNameAndPasswordNeedsMatchingPasswordsThenLogsInWithTheNewPair()
        Dim browser As Browser = AdminBrowser()
        ' The two new passwords differ ("abc" and "abd"), so the change must be refused and the
        ' old pair must still log in.
        Dim answer As String = browser.Post("DataSql.aspx?action=UserUP", "UserName", "newadmin", "Password", "123456", "NewPass1", "abc", "Newpass2", "abd")
        Assert.Contains("两次输入的密码不一样!", answer)
        Assert.Equal("登陆成功!", NewBrowser().Login())

        ' 另一个管理员的帐号不随之改变
        Process.Start("sqlite3", {Path.Combine(Site.Site, "Data", "GuestBook.db"), "INSERT INTO Managers VALUES ('second', '777777')"}).WaitForExit()
        ' With a second manager row inserted through the sqlite3 tool, the change succeeds. The
        ' new pair then logs in, the old pair fails and the second account still works.
        answer = browser.Post("DataSql.aspx?action=UserUP", "UserName", "newadmin", "Password", "123456", "NewPass1", "abc", "Newpass2", "abc")
        Try
            Assert.Equal("<script>alert('修改成功!');history.back();</script>", answer)
            Assert.Equal("登陆成功!", NewBrowser().Login("newadmin", "abc"))
            Assert.Equal("登陆失败!", NewBrowser().Login())
            Assert.Equal("登陆成功!", NewBrowser().Login("second", "777777"))
        Finally
            ' Restores the default account, which Login uses by default in every other test.
            browser.Post("DataSql.aspx?action=UserUP", "UserName", "demoadmin", "Password", "abc", "NewPass1", "123456", "Newpass2", "123456")
        End Try
    End Sub

    '-- 三处修正 --
    ' 错误的原密码只回答无当前用户; pageNo 不是数字时显示第一页; 没有 Face 时用头像 1
    '-- --
    <Fact>
    Public Sub SlipsWrongOldPasswordPageNoAndMissingFace()
        Dim browser As Browser = AdminBrowser()
        ' A wrong old password gets only the no-current-user answer, and the default login keeps
        ' working.
        Dim answer As String = browser.Post("DataSql.aspx?action=UserUP", "UserName", "x", "Password", "错的", "NewPass1", "a", "Newpass2", "a")
        Assert.Equal("<script>alert('无当前用户!');history.back();</script>", answer)
        Assert.Equal("登陆成功!", NewBrowser().Login())

        Dim title As String = "无头像" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' No Face field is posted, so the list must show avatar 1.
        browser.Post("DataSql.aspx?action=New", "Guest", "g", "Title", title, "Content", "c")
        Assert.Contains("Public/Face/1.gif", MessageTable(browser.GetText("Default.aspx"), title))

        ' A non-numeric pageNo must render the same page as pageNo=1.
        Assert.Equal(browser.GetText("Default.aspx?pageNo=1"), browser.GetText("Default.aspx?pageNo=abc"))
    End Sub

End Class
