Imports System.IO

''' <summary>ファイル・フォルダー操作。各関数は成功で True、失敗で False を返す。</summary>
Public Class clsFileIO

    ''' <summary>フォルダーの存在確認</summary>
    Public Function pfCheckDir(ByVal sPath As String) As Boolean
        ' Directory.Exists never throws: an invalid path or one without access also gives False.
        Return Directory.Exists(sPath)
    End Function

    ''' <summary>フォルダー作成(途中のフォルダーも作る)</summary>
    Public Function pfMakeDir(ByVal sPath As String) As Boolean
        Try
            Directory.CreateDirectory(sPath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>ファイルの存在確認</summary>
    Public Function pfCheckFile(ByVal sPath As String) As Boolean
        Return File.Exists(sPath)
    End Function

    ''' <summary>ファイル削除</summary>
    Public Function pfDeleteFile(ByVal sPath As String) As Boolean
        Try
            ' File.Delete does not throw for a file that is absent, so that case returns True; a
            ' missing folder in the path does throw and gives False.
            File.Delete(sPath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>フォルダーを中身ごと削除</summary>
    Public Function pfDeleteDir(ByVal sPath As String) As Boolean
        Try
            ' True deletes subfolders and files too; a folder that does not exist throws and gives
            ' False.
            Directory.Delete(sPath, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' フォルダー sSrcDir の中身をフォルダー sDestDir(なければ作る)へコピーする。既にあるファイルは上書きする。
    ''' </summary>
    Public Function pfCopyDir(ByVal sSrcDir As String, ByVal sDestDir As String) As Boolean
        Try
            ' Checked first so that a missing source returns False before CopyDirectory is
            ' reached.
            If Directory.Exists(sSrcDir) = False Then
                Return False
            End If
            ' With overwrite True, the copy merges into an existing sDestDir: files of the same
            ' name are replaced and others already there are kept.
            FileIO.FileSystem.CopyDirectory(sSrcDir, sDestDir, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
