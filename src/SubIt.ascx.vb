''' <summary>
''' Builds the message form as one HTML string in SubString and writes it to the response on load.
''' The form posts to DataSql.aspx?action=New unless a client-side Check(this) returns false, and
''' its field names Guest, Title, Email, HomePage, Face and Content are the keys NewMessage's NewMes
''' reads from Request.Form, so a rename here needs the same rename there. The avatar area shows
''' twelve images in three rows of four, each row followed by radio buttons valued 1 to 12 with 1
''' preselected, matching the 1 to 12 range NewMes accepts for Face.
''' </summary>
Public Class SubIt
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
        Response.Write(SubString)
    End Sub

    Private Function SubString() As String
        SubString = "<table width=""778"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
        SubString = SubString & "<form action=""DataSql.aspx?action=New"" onsubmit=""return Check(this);"" method=""post"" Name=""frm1"">"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "width=""212"" height=""25"" align=""center"">用户呢称</td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "width=""566"" colspan=""4""><input name=""Guest"" type=""text"" id=""Guest"" size=""60"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                    "width=""212"" height=""25"" align=""center"">留言主题</td>"
        SubString = SubString & "<td class=""bottomborder""" & _ 
                        "width=""566"" colspan=""4""><input name=""Title"" type=""text"" id=""Title"" size=""60"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""25"" align=""center"">电子邮件</td>"
        SubString = SubString & "<td class=""bottomborder""colspan=""4"">"
        SubString = SubString & "<input name=""Email"" type=""text"" id=""Email"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "width=""212"" height=""25"" align=""center"">个人网站</td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "width=""566"" colspan=""4"">"
        SubString = SubString & "<input name=""HomePage"" type=""text"" id=""HomePage"" value=""Http://""/></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""25"" rowspan=""6"" align=""center"" valign=""top"">选择头像</td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""90"" align=""center""><img src=""Public/Face/1.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><img src=""Public/Face/2.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><img src=""Public/Face/3.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "align=""center""><img src=""Public/Face/4.gif""/></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""25"" align=""center""><input type=""radio"" name=""Face"" value=""1"" checked=""checked""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""2"" /></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""3"" /></td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""4"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""90"" align=""center""><img src=""Public/Face/5.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><img src=""Public/Face/6.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><img src=""Public/Face/7.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "align=""center""><img src=""Public/Face/8.gif""/></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""25"" align=""center""><input type=""radio"" name=""Face"" value=""5"" /></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""6"" /></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""7"" /></td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""8"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""90"" align=""center""><img src=""Public/Face/9.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><img src=""Public/Face/10.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><img src=""Public/Face/11.gif""/></td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "align=""center""><img src=""Public/Face/12.gif""/></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""25"" align=""center""><input type=""radio"" name=""Face"" value=""9"" /></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""10"" /></td>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""11"" /></td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "align=""center""><input type=""radio"" name=""Face"" value=""12"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder rightborder""" & _
                        "height=""25"" align=""center"">留言内容</td>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "colspan=""4""><textarea name=""Content"" cols=""60"" rows=""8"" id=""Content""></textarea></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "<tr>"
        SubString = SubString & "<td class=""bottomborder""" & _
                        "height=""30"" colspan=""5"" align=""center"">"
        SubString = SubString & "<input type=""submit"" name=""Submit"" value=""我要留言"" /></td>"
        SubString = SubString & "</tr>"
        SubString = SubString & "</form>"
        SubString = SubString & "</table>"
    End Function

End Class
