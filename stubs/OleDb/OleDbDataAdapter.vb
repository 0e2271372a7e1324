' 替身: Mono 没有 Jet OLE DB 提供程序, 这个类代替 System.Data.OleDb 的同名类, 用 Mono.Data.Sqlite 填充 DataSet.
' Stand-in for the Jet OLE DB provider, which Mono lacks; it is not the real provider.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter

        Private Adapter As SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Adapter = New SqliteDataAdapter(OleDbCommand.JetSql(selectCommandText), selectConnection.Connection)
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Adapter.Fill(dataSet, srcTable)
        End Function

        Public Sub Dispose()
            Adapter.Dispose()
        End Sub

    End Class

End Namespace
