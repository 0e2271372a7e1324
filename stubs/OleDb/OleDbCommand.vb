' 替身: Mono 没有 Jet OLE DB 提供程序, 这个类代替 System.Data.OleDb 的同名类, 把 SQL 交给 Mono.Data.Sqlite.
' Stand-in for the Jet OLE DB provider, which Mono lacks; it is not the real provider.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand

        Private Command As SqliteCommand

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            Command = New SqliteCommand(JetSql(cmdText), connection.Connection)
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Command.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(Command.ExecuteReader(behavior))
        End Function

        Public Sub Dispose()
            Command.Dispose()
        End Sub

        '-- JetSql --
        ' Jet 把 True 和 False 存为 -1 和 0
        ' 引号之外的 true, false 换成 -1, 0; 引号内的文字不动
        '-- --
        Friend Shared Function JetSql(ByVal strSql As String) As String
            Dim parts() As String = Split(strSql, "'")
            Dim i As Integer
            For i = 0 To UBound(parts) Step 2
                parts(i) = Regex.Replace(parts(i), "\btrue\b", "-1", RegexOptions.IgnoreCase)
                parts(i) = Regex.Replace(parts(i), "\bfalse\b", "0", RegexOptions.IgnoreCase)
            Next
            JetSql = Join(parts, "'")
        End Function

    End Class

End Namespace
