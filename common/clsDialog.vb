''' <summary>ダイアログ表示。両ツールの参照ボタンが使う。</summary>
Public Class clsDialog

    ''' <summary>フォルダー参照ダイアログ</summary>
    ''' <param name="sTitle">ダイアログの説明文</param>
    ''' <param name="sInitDir">初期表示フォルダー</param>
    ''' <param name="sDir">選択されたフォルダー</param>
    ''' <param name="bNewFolder">新しいフォルダーの作成ボタンを表示するか</param>
    ''' <returns>True(選択) or False(キャンセル)</returns>
    Public Function dlgFolderBrowser(ByVal sTitle As String, _
                                     ByVal sInitDir As String, _
                                     ByRef sDir As String, _
                                     ByVal bNewFolder As Boolean) As Boolean
        Using dlg As New FolderBrowserDialog
            dlg.Description = sTitle
            ' Trailing separators are removed from the starting folder, so "C:\Data\" opens as
            ' C:\Data.
            dlg.SelectedPath = sInitDir.TrimEnd("\"c, "/"c)
            dlg.ShowNewFolderButton = bNewFolder
            ' On Cancel sDir is left as the caller passed it.
            If dlg.ShowDialog() <> DialogResult.OK Then
                Return False
            End If
            ' The chosen path is returned as the dialog gives it; clsDataAccess paths need a
            ' trailing separator, which the caller must add.
            sDir = dlg.SelectedPath
        End Using
        Return True
    End Function

End Class
