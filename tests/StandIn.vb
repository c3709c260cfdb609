Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the SQL Server Express stand-in (stubs/SqlExpress) on a database file of its own, as the
''' README starts it, and puts rows straight into that file.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Private ReadOnly sDbFile As String = Path.Combine(Path.GetTempPath(), "st_" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly server As Process

    Public Sub New()
        Dim sExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlExpress.exe")
        server = Process.Start(New ProcessStartInfo("mono", """" & sExe & """ """ & sDbFile & """") With {
                               .UseShellExecute = False, .RedirectStandardOutput = True})
        server.StandardOutput.ReadLine()
    End Sub

    ''' <summary>Empty tables, made anew from the schema that ships with 002.</summary>
    Public Sub Reset()
        Exec("DROP TABLE IF EXISTS M_パネルメーカー; DROP TABLE IF EXISTS M_パネル情報; " &
             "DROP TABLE IF EXISTS M_顧客情報; DROP TABLE IF EXISTS T_計測管理;")
        Exec(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
    End Sub

    ''' <summary>Runs sSQL with values as the parameters @p0, @p1, ...</summary>
    Public Sub Exec(ByVal sSQL As String, ByVal ParamArray values() As Object)
        Using cn As New SqliteConnection("Data Source=" & sDbFile)
            cn.Open()
            Using cmd As New SqliteCommand(sSQL, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
        File.Delete(sDbFile)
    End Sub

End Class
