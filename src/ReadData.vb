Imports System.Data.OleDb
Imports System.Web.HttpContext
Public Class ReadData

    Dim conn as OleDbConnection ' 建立访问连接

    '-- Insert --
    ' 用于数据库插入数据
    ' 数据库链接自动建立和关闭
    '--  --
    Public Sub Insert(ByVal strSql As string)
        ConnSQL ' 建立访问链接
        Dim cmd as new OleDbCommand(strSql,conn)	' 建立 Command 对象的实例
        Try
            cmd.ExecuteNonQuery ' 执行SQL
        Finally
            cmd.Dispose ' 释放资源
            conn.Close ' 关闭连接
            conn.Dispose ' 释放连接
        End Try
    End Sub

    '-- Quee --
    ' 用来查询数据库数据
    ' 数据库链接自动建立和关闭
    ' 返回数据已打开的 DataReader, 关闭它时连接随之关闭
    '-- --
    Public Function Quee(ByVal strSql As string) As OleDbDataReader
        ConnSQL ' 建立访问链接
        Dim cmd as new OleDbCommand(strSql,conn)	' 建立 Command 对象的实例
        Dim dr As OleDbDataReader = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection) ' 执行SQL
        Do While dr.Read() ' 绑定数据
            Quee = dr
            Exit Function
        Loop
        dr.Close
        cmd.Dispose
        conn.Close
        conn.Dispose
    End Function

    '-- WebConfig --
    ' 用来读取Web配置文件的配置
    '-- --
    Public Function WebConfig(ByVal key As String) As String
        WebConfig =  System.Configuration.ConfigurationSettings.AppSettings(key)
    End Function

    '-- ConnSQL --
    ' 用于建立与数据库之间的连接
    '-- --
    Private Sub ConnSQL()
        Dim strConn as object = "Provider = Microsoft.Jet.OLEDB.4.0;Data Source = " 
        strConn = strConn & Current.Server.MapPath(WebConfig("DBPath")) ' 链接字符串
        conn = new OleDbConnection(strConn)
        conn.Open
    End Sub

End Class
