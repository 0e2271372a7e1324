''' <summary>
''' Serves an administration back office by writing raw HTML strings straight to the response, with
''' no server controls. Each request first passes a session check. The query-string value "action"
''' then picks one fragment to write after the shared head markup. A request with no recognised
''' action gets a frameset whose three frames request this same page again with action Top, List and
''' Main, so one page load fans out into three more requests. The menu from List reloads this page
''' into the frame named main with pass or howShow, and the forms those produce post to DataSql.aspx
''' rather than back here.
''' </summary>
Public Class admin
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面的代码。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the whole response by hand: the guard first, then the head, then one body fragment
    ''' chosen by action.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        '判断是否有权限
        If IsNumeric(Session.Item("Admin")) = False Then
            Response.Write("你当前没有权限,需要身份验证,请重新登陆")
            ' Expires 0 and no-cache keep this denial from being cached, so after logging in the
            ' next request reaches the server again.
            Response.Expires = 0
            Response.CacheControl = "no-cache"
            ' Response.End stops the request here by aborting the thread, so none of the markup
            ' below is written. Without it the denial text would be followed by the full admin
            ' page.
            Response.End()
        End If
        '将超链接穿过来的传值接收出来
        Dim ActionName As String = Trim(Request.QueryString("action"))
        ' Head is written for every action, so each frame's document gets the same doctype,
        ' charset and stylesheet. Head closes head but opens no body, which leaves each branch to
        ' start its own body or frameset.
        Response.Write(Head)
        ' Matching is case sensitive under VB's default binary comparison. For example, "main" or
        ' "LIST" falls to Case Else and returns the frameset, which then nests frames inside the
        ' frame.
        Select Case ActionName
            Case "Main"
                Response.Write(Defaultx())
            Case "Top"
                ' The top band is only 30 pixels high in the frameset, so this banner is sized to
                ' fit that height.
                Response.Write("<body background='images/bg3.jpg'><b>")
                Response.Write("<table width=100%  border=0 cellspacing=0 cellpadding=0><tr><td height='30' width=150>")
                Response.Write("<img src='images/logo.gif'>")
                Response.Write("</td><td width=500 align=left>")
                Response.Write(" &nbsp;&nbsp;欢迎 登陆&nbsp;&nbsp;")
                Response.Write("</td><td>")
                Response.Write("官方公告：")
                Response.Write("</td></tr>")
                Response.Write("</b></body>")
            ' List fills the 150-pixel left frame with the menu.
            Case "List"
                Response.Write(Tree())
            Case "pass"
                Response.Write(Pass())
            Case "howShow"
                Response.Write(hShow())
            ' Anything else, including an empty action, gives the outer frameset. This is the
            ' entry point when the page is opened without parameters.
            Case Else
                Response.Write(Frame())
        End Select
    End Sub

    ''' <summary>
    ''' Returns the static welcome page for the main frame as several stacked tables separated by
    ''' 1-pixel divs. Assigning to the function name accumulates the string, the same pattern every
    ''' builder below uses. The text has no logic and can be edited freely as long as each table
    ''' still opens and closes.
    ''' </summary>
    Private Function Defaultx() As String
        Defaultx = "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        Defaultx = Defaultx & "<tr align=""center""> "
        Defaultx = Defaultx & "<td height=25 bgcolor=""#CCCCCC"" class=""topbg""><strong>留言本使用说明</strong></td> "
        Defaultx = Defaultx & "<tr  bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23 class=""tdbg"">开 发 人: 王明&nbsp;&nbsp;&nbsp; 完成日期:2005/11/11&nbsp;&nbsp; 联系方式:QQ(10000000) http://www.guestbook-demo.example</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "<tr  bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23 class=""tdbg"">技术参考: VB.Net&nbsp;&nbsp;AJAX技术(有于时间问题,只写了IE浏览器部分)</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "<tr  bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23 class=""tdbg"">运行环境: .Net Framework 1.1,IIS 5.0+,IE6.0 (Win2003/IIS6.0/IE6.0调试)</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "<tr  bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23 class=""tdbg"">版本说明: 当前版本 RALMETEC V 1.0 ,主要是练AJAX技术的.有不完善的地方希望一起交流. </td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "</table>"
        Defaultx = Defaultx & "<div style=""height:1px ""></div>"
        Defaultx = Defaultx & "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        Defaultx = Defaultx & "<tr align=""center""> "
        Defaultx = Defaultx & "<td width=""100%"" height=25 bgcolor=""#CCCCCC"" class=""topbg""><strong>相关说明</strong></td> "
        Defaultx = Defaultx & "<tr bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23  class=""tdbg"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; 本版本适合单人用户,内置管理员帐号(demoadmin,123456) . 有什么问题可以到我网站上留言.或者EMAIL:demoadmin@guestbook-demo.example </td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "<tr  bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23 class=""tdbg"">当前版本除了JS之外的部分全部封装了.主要是感觉在排版表格比较乱的时候控件不好用,再加上我觉得这样更适合使用AJAX.</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "</table>"
        Defaultx = Defaultx & "<div style=""height:1px ""></div>"
        Defaultx = Defaultx & "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        Defaultx = Defaultx & "<tr align=""center""> "
        Defaultx = Defaultx & "<td height=25 colspan=2 class=""topbg"" bgcolor=""#CCCCCC""><strong>功能局部介绍</strong></td> "
        Defaultx = Defaultx & "<tr bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td height=23  class=""tdbg"">无 刷 新:</td>"
        Defaultx = Defaultx & "<td height=23  class=""tdbg"">很多操作都可以在无刷新的情况下完成(编辑 删除 回复 固顶 封锁IP)当然得在登陆以后.</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "<tr  bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td width=""16%"" class=""tdbg"" height=23>刷&nbsp;&nbsp;&nbsp; 新:</td>"
        Defaultx = Defaultx & "<td width=""84%"" class=""tdbg"">刷新的地方主要是再度获取服务器信息,留言,后台管理这几部分.</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "<tr bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td width=""16%"" class=""tdbg"" height=23>&nbsp;</td>"
        Defaultx = Defaultx & "<td width=""84%"" class=""tdbg"">具体功能大家可以尝试一下(在Web.Config中有部分设置我没用程序实现,里面加了说明)</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "</table>"
        Defaultx = Defaultx & "<div style=""height:1px ""></div>"
        Defaultx = Defaultx & "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        Defaultx = Defaultx & "<tr align=""center""> "
        Defaultx = Defaultx & "<td height=25 colspan=2 class=""topbg"" bgcolor=""#CCCCCC""><strong>开发手记</strong></td> "
        Defaultx = Defaultx & "<tr bgcolor=""#F2F2F2""> "
        Defaultx = Defaultx & "<td colspan=""2""  class=""tdbg"">&nbsp;&nbsp;&nbsp;首先向大家道歉,由于时间原因,代码基本没做注释,所以就不开放了.这段时间比较郁闷,没钱的日子真难过啊.大学毕业了,由于<br>"
        Defaultx = Defaultx & "喜欢计算机,课挂了一大堆,连毕业证都没搞上.忙着找工作(以前找的几个单位不太合适,一个月休息一天的也有!在太原真难熬啊!),<br>"
        Defaultx = Defaultx & "以前开发的一些程序随着空间的到期都没了,真郁闷.哎,不说了.我现在用的朋友的空间挂的域名,速度可能比较慢,如果有兴趣和我<br>"
        Defaultx = Defaultx & "联系可以到我的BLOG:http://blog.guestbook-demo.example给我留言.</td>"
        Defaultx = Defaultx & "</tr>"
        Defaultx = Defaultx & "</table>"
        Defaultx = Defaultx & "<div style=""height:1px ""></div>"
        Defaultx = Defaultx & "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        Defaultx = Defaultx & "<tr align=""center""> "
        Defaultx = Defaultx & "<td height=25 colspan=2 class=""topbg"" bgcolor=""#CCCCCC""><strong>Copyright (C) 2005 ; www.guestbook-demo.example </strong></td> "
        Defaultx = Defaultx & "</table>"
        Return Defaultx
    End Function

    ''' <summary>
    ''' Rows "30,*" give a 30-pixel top frame and the rest below, which cols "150,*" splits into a
    ''' 150-pixel menu and the remainder. Frame names matter: Tree's links target "main", so
    ''' renaming that frame makes them open in new windows. The noframes body is empty, so a browser
    ''' without frames shows nothing.
    ''' </summary>
    Private Function Frame() As String
        Frame = "<frameset rows=""30,*"" cols=""*"">"
        Frame = Frame & "<frame src=""Admin.aspx?action=Top"" name=""top"" frameborder=""no"" scrolling=""NO"" noresize>"
        Frame = Frame & "<frameset cols=""150,*"">"
        Frame = Frame & "<frame src=""Admin.aspx?action=List"" name=""leftFrame""  scrolling=""Yes"" frameborder=""no"" noresize>"
        Frame = Frame & "<frame src=""Admin.aspx?action=Main"" name=""main"" frameborder=""no"" scrolling=""Yes"">"
        Frame = Frame & "</frameset>"
        Frame = Frame & "</frameset>"
        Frame = Frame & "<noframes><body>"
        Frame = Frame & "</body></noframes>"
        Return Frame
    End Function

    ''' <summary>
    ''' Menu for the left frame. Links with target main replace only the right-hand frame, while the
    ''' logout link targets _parent so the whole frameset is replaced. Relative hrefs beginning with
    ''' "?" reload this same page with a new action.
    ''' </summary>
    Private Function Tree() As String
        Tree = "<table width=""98%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
        Tree = Tree & "<tr>"
        Tree = Tree & "<th height=""30"" align=""center"">用户控制菜单</th>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""23"" align=""center""><a href=""DataSql.aspx?action=Logout"" target=""_parent"">退出登陆</a></td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""23"" align=""center""><a href=""?action=Main"" target=""main"">菜单首页</a></td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""23"" align=""center""><a href=""?action=pass"" target=""main"">修改密码</a></td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""25""><strong>&nbsp;&nbsp;高级管理</strong></td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""23"" align=""center""><a href=""?action=howShow"" target=""main"">显示控制</a></td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""25"">&nbsp;&nbsp;版权所有</td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""20"" align=""center"">www.guestbook-demo.example</td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "<tr>"
        Tree = Tree & "<td height=""20"" align=""center"">Ver 1.0 </td>"
        Tree = Tree & "</tr>"
        Tree = Tree & "</table>"
        Return Tree
    End Function

    ''' <summary>
    ''' Shared document head. The frameset doctype fits the Case Else output, which follows this
    ''' head with a frameset rather than a body. The gb2312 charset meta tells the browser how to
    ''' decode the Chinese text.
    ''' </summary>
    Private Function Head() As String
        Head = "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.01 Frameset//EN"" ""http://www.w3.org/TR/html4/frameset.dtd"">"
        Head = Head & "<html>"
        Head = Head & "<head>"
        Head = Head & "<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">"
        Head = Head & "<title>管理员管理</title>"
        Head = Head & "<link href=""Public/CSS/style.css"" rel=""stylesheet"" type=""text/css"">"
        Head = Head & "</head>"
        Return Head
    End Function

    ''' <summary>
    ''' Password change form for the main frame. It posts UserName, Password, NewPass1 and Newpass2
    ''' to DataSql.aspx with action UserUP. The receiving page reads these field names, so they must
    ''' stay as written, including the differing case of the two new-password names. This page does
    ''' no checking of its own, such as comparing the two new passwords.
    ''' </summary>
    Private Function Pass() As String
        Pass = "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        ' The form opens inside the table and wraps all the input rows, so every field is
        ' submitted together.
        Pass = Pass & "<form action=""DataSql.aspx?action=UserUP"" method=""post"">"
        Pass = Pass & "<tr align=""center""> "
        Pass = Pass & "<td height=25 colspan=2 class=""topbg"" bgcolor=""#CCCCCC""><strong>修改用户和密码</strong></td> "
        Pass = Pass & "<tr bgcolor=""#F2F2F2"">"
        Pass = Pass & "<td height=""23"" align=""left"">用户名</td>"
        Pass = Pass & " <th height=""23"" align=""left""><input name=""UserName"" type=""text"" id=""UserName""></th>"
        Pass = Pass & "</tr>"
        Pass = Pass & "<tr bgcolor=""#F2F2F2""> "
        Pass = Pass & "<td height=23  class=""tdbg"">原密码</td>"
        Pass = Pass & "<td height=23 bgcolor=""#F2F2F2""  class=""tdbg""><input name=""Password"" type=""password"" id=""Password""></td>"
        Pass = Pass & "</tr>"
        Pass = Pass & "<tr  bgcolor=""#F2F2F2""> "
        Pass = Pass & "<td width=""16%"" class=""tdbg"" height=23>新密码</td>"
        Pass = Pass & "<td class=""tdbg""><input name=""NewPass1"" type=""password"" id=""NewPass1""></td>"
        Pass = Pass & "</tr>"
        Pass = Pass & "<tr bgcolor=""#F2F2F2""> "
        Pass = Pass & "<td width=""16%"" class=""tdbg"" height=23>新密码</td>"
        Pass = Pass & "<td class=""tdbg""><input name=""Newpass2"" type=""password"" id=""Newpass2""></td>"
        Pass = Pass & "</tr>"
        Pass = Pass & "<tr align=""center"" bgcolor=""#F2F2F2"">"
        Pass = Pass & "<td height=25 colspan=""2"" class=""tdbg""><input type=""submit"" name=""Submit"" value=""确认修改""></td>"
        Pass = Pass & "</tr>"
        Pass = Pass & "</form>"
        Pass = Pass & "</table>"
        Return Pass
    End Function

    ''' <summary>
    ''' Display-settings form that posts Table and Color to DataSql.aspx with action UPShow. Both
    ''' inputs are marked on screen as not yet supported, and nothing here reads or prefills the
    ''' current values.
    ''' </summary>
    Private Function hShow() As String
        hShow = "<table cellpadding=""2"" cellspacing=""1"" border=""0"" width=""100%"" class=""table"" align=center>"
        hShow = hShow & "<form action=""DataSql.aspx?action=UPShow"" method=""post"">"
        hShow = hShow & "<tr align=""center""> "
        hShow = hShow & "<td height=25 colspan=2 class=""topbg"" bgcolor=""#CCCCCC""><strong>显示控制</strong></td> "
        hShow = hShow & "<tr bgcolor=""#F2F2F2"">"
        hShow = hShow & "<td width=""16%"" height=""23"" align=""left"">表格宽度</td>"
        hShow = hShow & "<th height=""23"" align=""left""><input name=""Table"" type=""text"" id=""Table"">(暂时不支持)</th>"
        hShow = hShow & "</tr>"
        hShow = hShow & "<tr bgcolor=""#F2F2F2""> "
        hShow = hShow & "<td height=23  class=""tdbg"">背景颜色</td>"
        hShow = hShow & "<td height=23 bgcolor=""#F2F2F2""  class=""tdbg""><input name=""Color"" type=""text"" id=""Color"">"
        hShow = hShow & "(暂时不支持)</td>"
        hShow = hShow & "</tr>"
        hShow = hShow & "<tr align=""center"" bgcolor=""#F2F2F2"">"
        hShow = hShow & "<td height=25 colspan=""2"" class=""tdbg""><input type=""submit"" name=""Submit"" value=""确认修改""></td>"
        hShow = hShow & "</tr>"
        hShow = hShow & "</form>"
        hShow = hShow & "</table>"
        Return hShow
    End Function

End Class
