''' <summary>
''' Writes the opening of an HTML page and the top menu on load, HeadHtml first and HeadContent
''' second. HeadHtml emits the doctype, html and head elements with a title from the HostName app
''' setting read by GetConfig, a stylesheet link and a no-cache meta tag, then opens the body that
''' Foot closes. HeadContent picks the menu from the session value admin: without a numeric value it
''' offers viewing, signing and a login link run by Login(this) on double-click; with one, such as
''' the 1 NewMessage stores at login, it links to admin.aspx and action=Logout instead.
''' </summary>
Public Class Head
    Inherits System.Web.UI.UserControl

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Write(HeadHtml)
        Response.Write(HeadContent)
    End Sub

    Private Function HeadHtml() As String
        HeadHtml = "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN"" >" & vbCr
        HeadHtml = HeadHtml & "<HTML>" & vbCr
        HeadHtml = HeadHtml & "<HEAD>" & vbCr
        HeadHtml = HeadHtml & vbTab & "<title>" & GetConfig("HostName") & "</title>"  & vbCr
        HeadHtml = HeadHtml & vbTab & "<link href=""Public/CSS/Public.css"" rel=""stylesheet"" type=""text/css"" />" & vbCr
        HeadHtml = HeadHtml & vbTab & "<META HTTP-EQUIV=""PRAGMA"" CONTENT=""NO-CACHE"">"
        HeadHtml = HeadHtml & "</HEAD>" & vbCr
        HeadHtml = HeadHtml & "<body>" & vbCr
    End Function

    Private Function HeadContent() As String
        If Not IsNumeric(session("admin")) Then
            HeadContent = HeadContent & "<div id=""Top01"" class=""divRight blakBGC""><a href=""Default.aspx"">查看留言</a> "
            HeadContent = HeadContent & "<a href=""SubForm.aspx"">签写留言</a> <a ondblclick=""Login(this);"">管理登陆</a>&nbsp;&nbsp;&nbsp;&nbsp;</div>" & vbCr
        Else 
            HeadContent = HeadContent & "<div id=""Top01"" class=""divRight blakBGC""><a href=""Default.aspx"">查看留言</a> "
            HeadContent = HeadContent & "<a href=""SubForm.aspx"">签写留言</a> <a href =""admin.aspx"">后台管理</a> "
            HeadContent = HeadContent & "<a href =""DataSql.aspx?action=Logout"">退出登陆</a>&nbsp;&nbsp;&nbsp;&nbsp;</div>" & vbCr
        End If
    End Function

    '-- GetConfig --
    ' 获取配置文件信息
    '-- --
    Private Function GetConfig(ByVal key As String) As String
        GetConfig = System.Configuration.ConfigurationSettings.AppSettings(key)
    End Function

End Class
