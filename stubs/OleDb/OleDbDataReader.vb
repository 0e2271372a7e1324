' 替身: Mono 没有 Jet OLE DB 提供程序, 这个类代替 System.Data.OleDb 的同名类, 读取 Mono.Data.Sqlite 的结果.
' Stand-in for the Jet OLE DB provider, which Mono lacks; it is not the real provider.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataReader

        Private Reader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Me.Reader = reader
        End Sub

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Reader(name)
            End Get
        End Property

        Public Sub Close()
            Reader.Close()
        End Sub

    End Class

End Namespace
