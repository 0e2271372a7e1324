' 替身: Mono 没有 Jet OLE DB 提供程序, 这个类代替 System.Data.OleDb 的同名类, 把连接交给 Mono.Data.Sqlite.
' Stand-in for the Jet OLE DB provider, which Mono lacks; it is not the real provider.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Friend Connection As SqliteConnection

        '-- New --
        ' 从连接字符串中取出 Data Source 指向的数据库文件
        ' 以 WAL 模式打开, 未关闭的读取不会锁住其后的写入
        '-- --
        Public Sub New(ByVal connectionString As String)
            Dim part, file As String
            For Each part In Split(connectionString, ";")
                If LCase(Trim(Split(part, "=")(0))) = "data source" Then
                    file = Trim(Mid(part, InStr(part, "=") + 1))
                End If
            Next
            Connection = New SqliteConnection("Data Source=" & file & ";Journal Mode=WAL")
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose()
            Connection.Dispose()
        End Sub

    End Class

End Namespace
