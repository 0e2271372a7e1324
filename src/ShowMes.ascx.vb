Imports System.Data.OleDb

''' <summary>
''' Writes a paged list of stored messages straight into the response on every load: GuestList reads
''' the whole Messages table, then writes a pager, one HTML table per row of the chosen page, and
''' the pager again.
''' </summary>
Public Class ShowMes
    Inherits System.Web.UI.UserControl
#Region " Web 窗体设计器生成的代码 "

    '该调用是由 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此调用。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Shared state: ConnSQL opens conn, GuestList fills ds and sets dr to each row in turn, and
    ''' TableString reads the current row from dr, so dr must be set before each TableString call.
    ''' </summary>
    Dim ds As New DataSet, dr As DataRow, conn As OleDbConnection
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GuestList()
    End Sub
    ''' <summary>
    ''' Builds a Jet OLE DB connection string from the DBPath app setting mapped to a physical path
    ''' and leaves the connection open; the caller closes it.
    ''' </summary>
    Public Sub ConnSQL()
        Dim strConn
        strConn = "Provider = Microsoft.Jet.OLEDB.4.0;" & "Data Source = " & System.Web.HttpContext.Current.Server.MapPath(WebConfig("DBPath"))

        conn = New OleDbConnection(strConn)
        conn.Open()
    End Sub
    ''' <summary>
    ''' Returns the appSettings value for key, or Nothing when the key is absent.
    ''' </summary>
    Public Function WebConfig(ByVal key As String) As String
        WebConfig = System.Configuration.ConfigurationSettings.AppSettings(key)
    End Function
    Private Sub GuestList()
        Dim strSQL As String, i As Integer, PageCount As Integer, PageSize As Integer, PageNo As Integer, START As Integer, ENDs As Integer, da As OleDbDataAdapter
        ' DESC applies only to MesID, so rows order by MesTop ascending, then highest ID first
        ' within each MesTop value.
        strSQL = "Select * From Messages Order by MesTop,MesID DESC"
        ConnSQL()
        da = New OleDbDataAdapter(strSQL, conn)
        da.Fill(ds, "RALMETECMes")
        ' The data now sits in ds, so the connection is closed before any HTML is written.
        conn.Close()
        conn.Dispose()
        da.Dispose()

        Dim RowCount As Integer = ds.Tables("RALMETECMes").Rows.Count
        PageSize = 15
        ' Assigning the Double quotient to an Integer rounds to nearest; the check below adds a
        ' page when it rounded down. 20 rows: 1.33 becomes 1, 15 < 20, so 2 pages; 40 rows: 2.67
        ' becomes 3 and stays; 0 rows gives 0 pages.
        PageCount = RowCount / PageSize
        PageCount = Int(PageCount * -1) * -1
        If (PageCount * PageSize) < RowCount Then
            PageCount = PageCount + 1
        End If
        ' A missing or non-numeric pageNo leaves PageNo at 0, which the next check turns into 1;
        ' there is no upper bound.
        If IsNumeric(Request.QueryString("pageNo")) Then PageNo = Request.QueryString("pageNo")
        If (Not IsNumeric(PageNo)) Or PageNo < 1 Then
            PageNo = 1
        End If
        ' With 40 rows and page 3, START is 30 and ENDs 44, clamped to 39. A page past the end,
        ' such as 5, gives START 60 and ENDs 39, so the loop writes no rows.
        START = (PageNo - 1) * PageSize
        ENDs = START + PageSize - 1
        If ENDs > RowCount - 1 Then
            ENDs = RowCount - 1
        End If
        PageString(PageSize, RowCount, PageCount, PageNo)
        For i = START To ENDs
            dr = ds.Tables("RALMETECMes").Rows(i)
            Response.Write(TableString(i))
        Next
        PageString(PageSize, RowCount, PageCount, PageNo)
    End Sub
    ''' <summary>
    ''' pageRow is the page size, rows the total, page the page count and pageNo the current page.
    ''' With 3 or fewer pages every page is linked.
    ''' </summary>
    Private Sub PageString(ByVal pageRow As Integer, ByVal rows As Integer, ByVal page As Integer, ByVal pageNo As Integer)
        Response.Write("<table width=""778"" border=""0"" cellspacing=""0"" cellpadding=""0"">")
        Response.Write("<tr>")
        Response.Write("<td class=""bottomborder""height=""25"" align=""right"">")
        Dim i As Integer
        For i = 1 To page
            ' For more pages, the first three and the last four are linked, middle pages only
            ' within two of pageNo, with an ellipsis at distance three: 20 pages at page 10 give 1
            ' 2 3 … 8 9 10 11 12 … 17 18 19 20.
            If i <= 3 And page > 3 Then
                Response.Write(" &nbsp;<a href=""?pageNo=" & i & """>" & i & "</a>&nbsp; ")
            End If
            If i > 3 And i < (page - 3) Then
                If i = (pageNo - 3) Or i = (pageNo + 3) Then
                    Response.Write(" &nbsp;...&nbsp; ")
                End If
                If i > (pageNo - 3) And i < (pageNo + 3) Then
                    Response.Write(" &nbsp;<a href=""?pageNo=" & i & """>" & i & "</a>&nbsp; ")
                End If
            End If
            ' The second test keeps pages 1 to 3 from being written twice when they also fall
            ' among the last four.
            If i >= (page - 3) And Not (i <= 3 And page > 3) Then
                Response.Write(" &nbsp;<a href=""?pageNo=" & i & """>" & i & "</a>&nbsp; ")
            End If
        Next
        Response.Write("　每页" & pageRow & "条　共" & rows & "条留言</td></tr></table>")
        ds.Dispose()

    End Sub
    ''' <summary>
    ''' i, the row's position in the table, makes element ids unique so client script can find this
    ''' message's table, name and content cells.
    ''' </summary>
    Private Function TableString(ByVal i As Integer) As String
        Dim td As Byte
        ' td becomes the rowspan of the picture cell: 2 when a reply exists, so that cell spans
        ' the reply row as well.
        If dr("MesReturn") = "" Then
            td = 1
        Else
            td = 2
        End If
        Dim Tstr, XP As String
        ' XP stays Nothing for unpinned rows and so adds nothing when concatenated.
        If dr("MesTop") = True Then
            XP = "<font color=red>(固顶)</font>"
        End If
        Tstr = "<table width=""778""  cellspacing=""0"" cellpadding=""0"" class=""MainFrame"" id=""table" & i & """>" & vbCr
        Tstr = Tstr & "	<tr>" & vbCr
        Tstr = Tstr & "		<td class=""rightborder"" width=""213"" align=""center""id=Guest" & i & ">" & HtmlText(dr("MesGuest")) & XP & "</td>" & vbCr
        Tstr = Tstr & "		<td class=""bottomborder"" width=""525"" height=""25"">主题：<XP>" & HtmlText(dr("MesTitle")) & "</XP></td>" & vbCr
        Tstr = Tstr & "		<td class=""bottomborder"" width=""20""><a href=""mailto:" & HtmlText(dr("MesEmail")) & """ target=""_blank""><img name="""" src=""Public/Img/gb-mail.gif"" width=""16"" height=""16"" alt=""" & HtmlText(dr("MesEmail")) & """ border=""0""/></a></td>" & vbCr
        Tstr = Tstr & "		 <td class=""bottomborder"" width=""20""><a href=""" & HtmlText(dr("MesHomePage")) & """ target=""_blank""><img name="""" src=""Public/Img/gb-url.gif"" width=""16"" height=""16"" alt=""" & HtmlText(dr("MesHomePage")) & """ border=""0""/></a></td>" & vbCr
        Tstr = Tstr & "	</tr>" & vbCr
        Tstr = Tstr & "	 <tr>" & vbCr
        Tstr = Tstr & "		<td class=""bottomborder rightborder"" width=""213"" height=""100"" rowspan=" & td & " align=""center"" valign=""top""><img src=""Public/Face/" & HtmlText(dr("MesHeadPic")) & ".gif"" width=""130""  alt="""" /><br/>" & HtmlText(dr("MesIP")) & "</td>" & vbCr
        Tstr = Tstr & "		<td class=""bottomborder"" colspan=""3"" id=""Content" & i & """ ondblclick=""return ShowEdit(this," & dr("MesID") & ");"">" & HtmlText(dr("MesContent")) & "</td>" & vbCr
        Tstr = Tstr & "	</tr>" & vbCr
        Tstr = Tstr & "	<tr>" & vbCr
        If td = 2 Then
            Tstr = Tstr & "		<td class=""bottomborder"" colspan=""3"">" & HtmlText(dr("MesReturn")) & "</td>" & vbCr
        End If
        Tstr = Tstr & "	</tr>" & vbCr
        Tstr = Tstr & "	<tr>" & vbCr
        Tstr = Tstr & "		<td class=""bottomborder rightborder"" align=""center"">" & dr("MesAddTime") & "</td>" & vbCr
        ' Each action passes this message's element id or MesID to a client function; edit runs on
        ' a single click, the others on double-click.
        Tstr = Tstr & "		<td class=""bottomborder""colspan=""2"" align=""right""><a onclick=""ShowEdit(Content" & i & "," & dr("MesID") & ");"">编辑</a>&nbsp;<a ondblclick=""Deltable(table" & i & "," & dr("MesID") & ");"">删除</a>&nbsp; <a ondblclick=""Return(table" & i & "," & dr("MesID") & ");"">回复</a> <a ondblclick=""TopAll(Guest" & i & "," & dr("MesID") & ");"">固顶</a>  <a ondblclick=""LocalIP(" & dr("MesID") & ");"">封锁IP</a></td>" & vbCr
        Tstr = Tstr & "		<td class=""bottomborder"">&nbsp;</td>" & vbCr
        Tstr = Tstr & "	</tr>" & vbCr
        Tstr = Tstr & "</table>" & vbCr
        TableString = Tstr
    End Function
    ''' <summary>
    ''' Convert.ToString turns DBNull into an empty string, so null columns render as empty text.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        Return Server.HtmlEncode(Convert.ToString(value))
    End Function
End Class
