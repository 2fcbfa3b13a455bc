' Evvevo.Data.RayADO, this part's database wrapper in the namespace that clsData names: what clsData calls, over System.Data.SqlClient.
Imports System.Data.SqlClient

Namespace Global.Evvevo.Data
    Public Class RayADO
        Public Property ConnectionString As String
        ''' <summary>
        ''' There is one connection per wrapper. Connect replaces it with a newly opened one, so
        ''' Connect must run before any statement and before BeginTransaction.
        ''' </summary>
        Private cn As SqlConnection
        ''' <summary>
        ''' Nothing outside a transaction; Commit and Rollback reset it to Nothing, so later
        ''' commands run without one.
        ''' </summary>
        Private tx As SqlTransaction

        Public Shared Function GetSqlClientWrapper() As RayADO
            Return New RayADO
        End Function

        Public Sub Connect()
            cn = New SqlConnection(ConnectionString)
            cn.Open()
        End Sub

        Public Sub Disconnect()
            cn.Close()
        End Sub

        ' Every statement runs on the one connection, inside the open transaction if there is one.
        Private Function Cmd(ByVal sql As String) As SqlCommand
            Return New SqlCommand(sql, cn, tx)
        End Function

        Public Function GetDataSet(ByVal sql As String) As DataSet
            Dim ds As New DataSet
            ' Fill puts each result set of the batch into its own table of the DataSet.
            Using da As New SqlDataAdapter(Cmd(sql))
                da.Fill(ds)
            End Using
            Return ds
        End Function

        Public Function ExecuteNonQuery(ByVal sql As String) As Integer
            Return Cmd(sql).ExecuteNonQuery()
        End Function

        Public Function ExecuteReader(ByVal sql As String) As IDataReader
            ' The reader stays open on the shared connection, so it must be closed before the next
            ' command, unless the connection string enables multiple active result sets.
            Return Cmd(sql).ExecuteReader()
        End Function

        Public Sub BeginTransaction()
            tx = cn.BeginTransaction()
        End Sub

        Public Sub CommitTransaction()
            tx.Commit()
            tx = Nothing
        End Sub

        Public Sub RollbackTransaction()
            tx.Rollback()
            tx = Nothing
        End Sub
    End Class
End Namespace
