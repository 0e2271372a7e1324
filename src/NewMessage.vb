Imports System.Data.OleDb
Imports System.Xml
Imports System.Web.HttpContext
''' <summary>
''' Serves requests by the action query value: Login, Logout and New need no session flag, while the
''' message, ban and settings actions run only when the session holds a numeric Admin value. Each
''' action builds its SQL text and hands it to a ReadData object, with Quee used for reads and
''' Insert used for inserts, updates and deletes alike.
''' </summary>
Public Class NewMessage
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' The public actions must finish the response themselves, Login through Response.End and
    ''' Logout and New through Response.Redirect, which ends the request by default; otherwise they
    ''' would run on into the permission check below.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用于初始化页的用户代码
        ' 这段代码成为典型,为后期所有的类似方法做表率.
        Dim Req as string = Trim(Request.QueryString("action"))
        ' Only the Login branch assigns this helper; every other action creates its own ReadData.
        Dim mre as ReadData

        '-- Login --
        ' 管理代码登陆
        ' 读取表单传送的数据: UserName, Password
        ' 查询数据库符合内容的数量
        '-- --
        select Case req
        Case "Login"
            Dim UName as string= Trim(Request.Form("UserName"))
            Dim UPass as string= Trim(Request.Form("Password"))
            Dim MyReader as OleDbDataReader
            mre = new ReadData
            ' SqlStr doubles single quotes in both values so each stays inside its SQL literal,
            ' for example it's becomes it''s.
            Dim strSql as string = "Select * From Managers where ManagerName = '" & _
            SqlStr(UName) & "'and ManagerPass = '" & SqlStr(UPass) & "'"
            MyReader = mre.Quee(strSql)
            Try
                ' Beyond the SQL filter, the stored name and password are compared again with the
                ' trimmed input; any exception while reading the columns, such as when no row is
                ' available, goes to the Catch and also reports failure.
                if Not (MyReader("ManagerPass")=UPass) or Not (MyReader("ManagerName")=UName) then
                Response.Write("登陆失败!")
                Else
                ' Stores 1 under Admin, the numeric flag that the IsNumeric gate below and the
                ' header menu in Head both test.
                session.Add("Admin",1)
                Response.Write("登陆成功!")
                end if
                MyReader.Close
            Catch ex as Exception
                Response.Write("登陆失败!")
            End Try
            ' Set here because Response.End skips the cache lines at the end of Page_Load.
            Response.Expires = 0
            Response.CacheControl = "no-cache"
            Response.End
        '-- Logout --
        ' 退出登陆时
        ' 删除所有Sessions管理Key
        ' 刷新首页页面
        Case "Logout"
            ' 删除所有InSession
            Session.RemoveAll
            ' With the session cleared, Admin is gone, so the header shows the visitor links again
            ' and the admin actions refuse until the next login.
            Response.Redirect("Default.aspx")
        Case "New"
            NewMes
        End Select

        ' ********************************* 以上opt不需要管理权限 
        ' ********************************* 以下所有操作需要管理权限

        if Not IsNumeric(session("Admin")) then
            Response.Write("你当前没有权限,需要身份验证,请重新登陆")
            Response.Expires = 0
            Response.CacheControl = "no-cache"
            Response.End
        end if
        ' Reached only with the Admin flag set; an action not listed here writes nothing and only
        ' gets the no-cache headers below.
        select case req
            Case "UpajaxContent"
                UpajaxContent
            Case "DelajaxContent"
                DelajaxContent
            Case "UpajaxReturn"
                UpajaxReturn
            Case "TopajaxReturn"
                TopajaxReturn
            Case "LocalpajaxReturn"
                LocalpajaxReturn
            Case "UPShow"
                UPShow
            Case "UserUP"
                UserUP
        End Select
        Response.Expires = 0
        Response.CacheControl = "no-cache"
    End Sub


    ''' <summary>
    ''' Checks the poster's IP against the IP table, validates and normalizes the posted fields,
    ''' inserts one Messages row and redirects home; each rejection writes an alert script that
    ''' steps back in history and ends the response.
    ''' </summary>
    Private Sub NewMes()

        Dim IPAddr as string = Request.UserHostAddress.ToString
        Dim mre as new ReadData()
        ' The IP table is the ban list that LocalpajaxReturn toggles; a listed address is refused
        ' before any field is read.
        Dim strSql as string = "Select * From IP where IPAddress = '" & IPAddr & "'"
        dim dr as OleDbDataReader = mre.Quee(strSql)
        Try
            ' A non-empty IPAddress means the address is banned; the When filter on the Catch
            ' below swallows an exception only when Quee returned Nothing, and then the post goes
            ' ahead.
            if dr("IPAddress") <> "" then
                dr.Close
                Response.Write("<script>alert('你的IP被禁止!');history.back();</script>")
                Response.end
            end if
            dr.Close
        Catch ex as Exception When dr Is Nothing
            
        End Try

        Dim MName,MContent,MTitle as String
        MName = Trim(Request.Form("Guest"))
        MTitle = trim(Request.Form("Title"))
        Dim MEmail as string = Trim(Request.Form("Email"))
        Dim MHomePage as string = Trim(Request.Form("HomePage"))
        Dim MHeadPic as string = Trim(Request.Form("Face"))
        MContent = Trim(Request.Form("Content"))
        ' Limits apply to trimmed text: the name 1 to 20 characters, the title 1 to 100 and the
        ' content 1 to 4000; a 21-character name, for example, is rejected here and Response.End
        ' stops the later checks.
        if MName = "" or MName.Length > 20 then
            Response.Write("<script>alert('用户呢称不能为空,并且不能多余20字！');history.back();</script>")
            Response.End
        end if
        if MTitle = "" or MTitle.Length > 100 then
            Response.Write("<script>alert('主题不能为空,并且不能多余100字！');history.back();</script>")
            Response.End
        end if
        if MContent = "" or MContent.Length > 4000 then
            Response.Write("<script>alert('内容不能为空,并且不能多余4000字！');history.back();</script>")
            Response.End
        end if

        ' Face must be a number from 1 to 12, the values of SubIt's radio buttons; OrElse skips
        ' the range test for non-numeric text, whose conversion to a number would throw, and any
        ' failure falls back to 1, so "0", "13" and "abc" all become 1.
        if Not IsNumeric(MHeadPic) OrElse (MHeadPic < 1 or MHeadPic > 12) then
            MHeadPic = 1
        End if

        if Not IsUrl(MHomePage) then
            MHomePage = "http://www.guestbook.example"
        else
            if Lcase(Mid(MHomePage,1,7)) <> "http://" And Lcase(Mid(MHomePage,1,8)) <> "https://" then
                MHomePage = "http://" & MHomePage
            end if
        end if

        ' Any address IsValidEmail rejects, an empty field included, is replaced by a fixed
        ' placeholder address.
        if Not IsValidEmail(MEmail) then
            MEmail = "guest@mail.example"
        End if

        ' Twelve columns take twelve values in order: the text fields through SqlStr, an empty
        ' MesReturn, a fixed number for MesQQ, the caller's IP, the face number unquoted, the
        ' current time as quoted text, MesPub 1 and MesTop 0, the flag TopajaxReturn later
        ' toggles.
        strSql = "Insert Into Messages(MesTitle,MesContent,MesReturn,MesGuest,MesEmail,MesHomePage,MesQQ,MesIP,MesHeadPic,MesAddTime,MesPub,MesTop) values ("
        strSql = strSql & "'" & SqlStr(MTitle) & "',"
        strSql = strSql & "'" & SqlStr(MContent) & "',"
        strSql = strSql & "'" & "" & "',"
        strSql = strSql & "'" & SqlStr(MName) & "',"
        strSql = strSql & "'" & SqlStr(MEmail) & "',"
        strSql = strSql & "'" & SqlStr(MHomePage) & "',"
        strSql = strSql & "111111,"
        strSql = strSql & "'" & IPAddr & "',"
        strSql = strSql & "" & MHeadPic & ","
        strSql = strSql & "'" & now & "',"
        strSql = strSql & "1,0)"
        mre.Insert(strSql)
        ' The redirect ends the request, so a new post never reaches the admin check in Page_Load.
        Response.Redirect("Default.aspx")
    end Sub

    '-- UpajaxContent --
    ' Ajax 测试
    ' 

    Private sub UpajaxContent()
        dim MContent as string = Trim(Request.Form("Content"))
        ' Assigning the query text to an Integer converts it, so a missing or non-numeric ID
        ' throws before any SQL is built and text such as 12.6 is rounded to 13; the other
        ' ID-based actions below behave the same way.
        dim mid as integer = Trim(Request.QueryString("ID"))
        dim mre as new ReadData()
        ' Replaces the stored body with the posted Content; this action writes no reply text.
        dim strSql as string = "Update Messages Set MesContent = '" & SqlStr(mcontent) & "' where MesID = " & mid
        mre.Insert(strSql)
    End Sub

    '-- UpajaxReturn --
    ' Ajax 测试
    ' 

    Private sub UpajaxReturn()
        dim MReturn as string = Trim(Request.Form("Return"))
        dim mid as integer = Trim(Request.QueryString("ID"))
        dim mre as new ReadData()
        ' Stores the posted Return text in MesReturn, the reply column that NewMes leaves empty.
        dim strSql as string = "Update Messages Set MesReturn = '" & SqlStr(Mreturn) & "' where MesID = " & mid
        mre.Insert(strSql)
    End Sub

    '-- DelajaxContent --
    ' Ajax 测试
    ' 

    Private sub DelajaxContent()
        dim mid as integer = Trim(Request.QueryString("ID"))
        dim mre as new ReadData()
        ' Removes the row outright through Insert and then writes a fixed reply text.
        dim strSql as string = "Delete From Messages where MesID = " & mid
        mre.Insert(strSql)
        Response.Write("删除成功!")
    End Sub

    '-- TopajaxReturn --
    ' Ajax 测试
    ' 

    Private sub TopajaxReturn()
        dim mid as integer = Trim(Request.QueryString("ID"))
        dim mre as new ReadData()
        dim strsql as string = "Select * From Messages where MesID = " & mid
        dim dr as OleDbDataReader = mre.Quee(strSql)
        ' Toggles the pin flag: a pinned row is unpinned and the reply is the HTML-encoded guest
        ' name alone, otherwise the row is pinned and the reply adds a red 固顶 marker after the
        ' name.
        if dr("MesTop") = true then
            strSql = "Update Messages Set MesTop= false where MesID = " & mid
            mre.Insert(strSql)
            Response.Write(Server.HtmlEncode(Convert.ToString(dr("MesGuest"))))
        else
            strSql = "Update Messages Set MesTop= true where MesID = " & mid
            mre.Insert(strSql)
            Response.Write(Server.HtmlEncode(Convert.ToString(dr("MesGuest"))) & "<font color=red>(固顶)</font>")
        End if
        dr.Close
        Response.Expires = 0
        Response.CacheControl = "no-cache"

    End sub

    '-- LocalpajaxReturn --
    ' Ajax 测试
    ' 

    Private sub LocalpajaxReturn()
        ' Query keys are matched case-insensitively, so "id" reads the same ID parameter the other
        ' actions use.
        dim mid as integer = Trim(Request.QueryString("id"))
        dim mre as new ReadData()
        dim strSql as string = "Select * From Messages where MesID = " & mid
        dim dr as OleDbDataReader = mre.Quee(strSql)
        dim mresult
        mresult = dr("MesIP")
        ' An empty stored IP leaves nothing to ban, so only 失败 is written and the ban list is
        ' untouched.
        if mresult = "" then
            Response.Write("失败!")
            dr.Close
        else
            dr.Close

            strSql = "Select * From IP where IPAddress = '" & mresult & "'"
            dr = mre.Quee(strSql)
            Try
                ' Toggles the address in the ban list NewMes checks: a present row is deleted with
                ' the reply 开放锁定, an absent one inserted with 成功锁定.
                if dr("IPAddress") <> "" then
                    strSql = "delete from IP where IPAddress = '" & mresult & "'"
                    mre.Insert(strSql)
                    Response.Write("开放锁定!")
                else
                    strSql = "Insert into IP(IPAddress) values('" & mresult & "')"
                    mre.Insert(strSql)
                    Response.Write("成功锁定!")
                end if
                dr.Close
            Catch Ex as Exception
                ' If the lookup throws, for example when no row is available, the address is
                ' treated as unlisted and inserted, the same outcome as the Else branch.
                strSql = "Insert into IP(IPAddress) values('" & mresult & "')"
                mre.Insert(strSql)
                Response.Write("成功锁定!")
            End Try

            Response.Expires = 0
            Response.CacheControl = "no-cache"
        end if

    End sub

    '-- UPShow --
    ' 2005-1-26
    ' 修改数据配置
    ' 目前只有一个 表格长度

    Private Sub UPShow()
        dim mTable as string = Trim(Request.Form("Table"))
        dim mPath as string
        if Not IsNumeric(mTable) then
            Response.Write("<script>alert('表格宽度必须为数字');history.back();</script>")
            Response.End
        end if
        ' MapPath resolves the relative path against the folder of the current request.
        mPath = Current.Server.MapPath("Data/Config.xml")
        dim doc as New XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities the file might
        ' reference.
        doc.XmlResolver = Nothing
        doc.Load(mPath)
        dim nodeList As XmlNodeList
        dim node as XmlNode
        ' The width goes into the first child node of the root Info element by position, whatever
        ' its name, so a comment or another element placed first would receive it; the whole
        ' document is then saved back over the same file.
        nodeList = doc.SelectSingleNode("Info").ChildNodes
        node = nodeList.Item(0)
        node.InnerText = mTable

        doc.save(mPath)
    End Sub

    '-- UserUP -- 
    ' 2005-1-26
    ' 修改管理员密码
    ' 需要验证管理员原来密码才能修改
    '-- --
    Private Sub UserUP()

            dim MName, NewPass1, Newpass2, oldPass as string
            MName = Trim(Request.Form("UserName"))
            oldPass = Trim(Request.Form("Password"))
            NewPass1 = Trim(Request.Form("NewPass1"))
            Newpass2 = Trim(Request.Form("Newpass2"))
            ' Set first because every outcome below ends with Response.End, which skips the cache
            ' lines at the end of Page_Load.
            Response.Expires = 0
            Response.CacheControl = "no-cache"
            if Not NewPass1 = Newpass2 then
                Response.Write("<script>alert('两次输入的密码不一样!');history.back();</script>")
                Response.End
            End if

            Dim mre as new ReadData()
            ' The manager row is found by the old password alone; the posted UserName plays no
            ' part in the lookup and becomes the new name in the update.
            Dim strSql as string = "Select * From Managers where ManagerPass = '" & SqlStr(oldPass) & "'"
            Dim dr as OleDbDataReader = mre.Quee(strSql)
            Try
                ' The stored password is checked again in code; on a match the update targets the
                ' row by its stored name and the old password and sets name and password together,
                ' with the reader closed before Insert runs.
                if dr("ManagerPass") <> oldPass then
                    dr.Close
                    Response.Write("<script>alert('更新失败!');history.back();</script>")
                    Response.End       
                Else
                    strSql = "Update Managers Set ManagerName = '" & SqlStr(MName) & "', ManagerPass = '" & SqlStr(NewPass1) & "'" & _
                    " where ManagerName = '" & SqlStr(dr("ManagerName")) & "' and ManagerPass = '" & SqlStr(oldPass) & "'"
                    dr.Close
                    mre.Insert(strSql)
                    Response.Write("<script>alert('修改成功!');history.back();</script>")
                    Response.End
                end if
            Catch ex as Exception When dr Is Nothing
                ' The When filter means this message appears only when Quee returned Nothing;
                ' other exceptions are not caught here.
                Response.Write("<script>alert('无当前用户!');history.back();</script>")
                Response.End
            End Try
    End Sub

#Region "子函数"

    ' ********************************
    ' 自定义的一些函数在这里..

    Private Function IsValidEmail(ByVal email As String) As Boolean
        Dim names As Array, part As String, letter As String
        Dim i As Int16, c As Int16
        ' Starts True, and every failed rule sets False and exits, so True survives only when all
        ' rules pass.
        IsValidEmail = True
        names = Split(email, "@") '接用@分成数组
        If UBound(names) <> 1 Then '如果不是两部分,就不符合条件
            IsValidEmail = False
            Exit Function
        End If
        For Each part In names '开始处理分成的两部分
            If Len(part) <= 0 Then '如果长度等于0
                IsValidEmail = False
                Exit Function
            End If
            For c = 1 To Len(part) '处理每一个字符
                letter = LCase(Mid(part, c, 1))
                ' After LCase each character of both parts must be a letter, a digit, an
                ' underscore, a hyphen or a dot, so a plus sign fails.
                If InStr("abcdefghijklmnopqrstuvwxyz_-.", letter) <= 0 And Not IsNumeric(letter) Then
                    IsValidEmail = False
                    Exit Function
                End If
            Next
            ' Neither the local part nor the domain may start or end with a dot.
            If Left(part, 1) = "." Or Right(part, 1) = "." Then
                IsValidEmail = False
                Exit Function
            End If
        Next
        If InStr(names(1), ".") <= 0 Then
            IsValidEmail = False
            Exit Function
        End If
        ' The text after the domain's last dot must be 2 or 3 characters: "mail.cn" gives 7 − 5 =
        ' 2 and passes, "host.info" gives 9 − 5 = 4 and fails.
        i = Len(names(1)) - InStrRev(names(1), ".")
        If i <> 2 And i <> 3 Then
            IsValidEmail = False
            Exit Function
        End If
        ' Two consecutive dots anywhere in the address also fail.
        If InStr(email, "..") > 0 Then
            IsValidEmail = False
        End If
    End Function

    Private Function IsUrl(ByVal url As String) As Boolean
        url = LCase(url)
        If InStr(url, ".") <= 0 Then
            IsUrl = False
            Exit Function
        End If
        ' After the dot test, the text passes if it contains "com", "cn" or "net" anywhere, not
        ' only at the end: "a.company.org" passes through "company", while "site.org" fails.
        If InStr(url, "com") > 0 Then
            IsUrl = True
            Exit Function
        End If
        If InStr(url, "cn") > 0 Then
            IsUrl = True
            Exit Function
        End If
        If InStr(url, "net") > 0 Then
            IsUrl = True
            Exit Function
        End If
        IsUrl = False
    End Function

    ' 转义 SQL 字符串中的单引号
    Private Function SqlStr(ByVal value As String) As String
        ' Every single quote is doubled, for example O'Brien becomes O''Brien, which keeps the
        ' value inside a quoted SQL literal.
        SqlStr = Replace(value, "'", "''")
    End Function

    #End Region

End Class
