Imports System.Data.SqlClient

''' <summary>
''' DB アクセス。DbConnectionStr の接続文字列で SQL を実行する(DBMSTyep "1" は SQL Server)。
''' 各関数は成功で True、失敗で False を返し、失敗時は ErrMsg(メッセージ)と LastErrInf(詳細)を設定する。
''' </summary>
Public Class clsDbAccess

    Public DbConnectionStr As String
    Public DBMSTyep As String
    ''' <summary>
    ''' Set only by SetErr and never cleared on success, so after a True return they can still hold
    ''' the text of an earlier failure.
    ''' </summary>
    Public LastErrInf As String
    Public ErrMsg As String

    ''' <summary>SELECT を実行し、結果を dsDataSet の sTableName テーブルに入れる。</summary>
    Public Function GetDataSet(ByVal sSQL As String, ByRef dsDataSet As DataSet, ByVal sTableName As String) As Boolean
        Try
            ' Fill opens the closed connection itself and closes it again, so no Open call is
            ' needed here; rows are added to sTableName alongside any it already holds.
            Using cn As New SqlConnection(DbConnectionStr)
                Using da As New SqlDataAdapter(sSQL, cn)
                    da.Fill(dsDataSet, sTableName)
                End Using
            End Using
            Return True
        Catch ex As Exception
            SetErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>結果を返さない SQL(INSERT/UPDATE/DELETE)を実行する。</summary>
    Public Function NoQueExecuteNonQuerySC(ByVal sSQL As String) As Boolean
        Try
            Using cn As New SqlConnection(DbConnectionStr)
                ' ExecuteNonQuery needs an open connection, unlike Fill in GetDataSet.
                cn.Open()
                Using cmd As New SqlCommand(sSQL, cn)
                    ' The affected-row count is dropped, so a statement that matches no rows still
                    ' returns True.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            SetErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>接続プールを空にする。</summary>
    Public Function ClearPoolSC() As Boolean
        Try
            ' ClearAllPools empties every pool of the process, not only the one for
            ' DbConnectionStr.
            SqlConnection.ClearAllPools()
            Return True
        Catch ex As Exception
            SetErr(ex)
            Return False
        End Try
    End Function

    Private Sub SetErr(ByVal ex As Exception)
        ErrMsg = ex.Message
        LastErrInf = ex.ToString()
    End Sub

End Class
