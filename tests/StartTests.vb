Imports ST_AddToListData
Imports ST_DBDataWrite

''' <summary>Start, 参照 and 終了 of both tools.</summary>
Public Class StartTests

    ''' <summary>
    ''' The default output folder both forms should show: OUTDATA beside the startup folder, ending
    ''' with the separator.
    ''' </summary>
    Private Shared ReadOnly sOutData As String = Path.Combine(Path.GetDirectoryName(Application.StartupPath), "OUTDATA") & Path.DirectorySeparatorChar

    <Theory>
    <InlineData(GetType(frmAddToList), "txtDataOutputPathFromVer1")>
    <InlineData(GetType(frmDBWrite), "txtDbOutputPath")>
    Public Sub Opens_centred_with_version_and_output_folder(ByVal formType As Type, ByVal sOutput As String)
        ' The form is shown on the shared UI thread, and any assertion failure is rethrown to the
        ' test.
        Ui.Run(Sub()
                   Using form As Form = CType(Activator.CreateInstance(formType), Form)
                       form.Show()
                       ' Pumping messages lets the form's Load handling fill the title and text
                       ' box before the checks.
                       Application.DoEvents()
                       Assert.Equal(FormStartPosition.CenterScreen, form.StartPosition)
                       ' The title must end with " : (" followed by the tool assembly's version
                       ' and ")".
                       Assert.EndsWith(" : (" & formType.Assembly.GetName().Version.ToString() & ")", form.Text)
                       Assert.Equal(sOutData, Find(Of TextBox)(form, sOutput).Text)
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData(GetType(frmAddToList), "txtDataOutputPathFromVer1", "btnDataOutputPathFromVer1")>
    <InlineData(GetType(frmAddToList), "txtInstollPathForVer2", "btnInstollPathForVer2")>
    <InlineData(GetType(frmDBWrite), "txtVer1InstorllPath", "btnVer1InstollPath")>
    <InlineData(GetType(frmDBWrite), "txtDbOutputPath", "btnDbDataOutputPath")>
    Public Sub Browse_puts_the_chosen_folder_with_a_trailing_backslash(ByVal formType As Type, ByVal sText As String, ByVal sButton As String)
        Ui.Run(Sub()
                   Using form As Form = CType(Activator.CreateInstance(formType), Form)
                       form.Show()
                       Dim sDir As String = Ui.NewFolder()
                       Dim text As TextBox = Find(Of TextBox)(form, sText)
                       text.Text = sDir
                       ' Cancel must leave the typed folder unchanged.
                       Ui.ClickAndAnswer(Find(Of Button)(form, sButton), "Cancel")
                       Assert.Equal(sDir, text.Text)
                       ' The browser starts at the text box's folder; OK chooses it.
                       Ui.ClickAndAnswer(Find(Of Button)(form, sButton), "OK")
                       ' A trailing backslash replaces any trailing separator, so on Unix
                       ' "/tmp/st_x/" becomes "/tmp/st_x\".
                       Assert.Equal(sDir.TrimEnd(Path.DirectorySeparatorChar) & "\", text.Text)
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData("STAddToListData.exe")>
    <InlineData("STDBDataWrite.exe")>
    Public Sub End_button_closes_the_window_and_ends_the_program(ByVal sExe As String)
        Dim sPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe)
        ' The version in parentheses is escaped because xdotool treats --name as a regular
        ' expression.
        Dim sTitle As String = Text.RegularExpressions.Regex.Escape("(" & Reflection.AssemblyName.GetAssemblyName(sPath).Version.ToString() & ")")
        Dim sFind As String = "search --onlyvisible --name " & sTitle
        ' Windows that already match before the launch are recorded, so only a newly appeared
        ' window counts as the tool's.
        Dim sBefore As String() = XDoTool(sFind).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Using tool As Process = Process.Start("mono", """" & sPath & """")
            Try
                Dim sWindow As String = Nothing
                Dim watch As Stopwatch = Stopwatch.StartNew()
                ' Polls every half second for up to 30 seconds while mono starts the tool.
                While sWindow Is Nothing AndAlso watch.Elapsed.TotalSeconds < 30
                    Threading.Thread.Sleep(500)
                    sWindow = XDoTool(sFind).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Except(sBefore).FirstOrDefault()
                End While
                Assert.NotNull(sWindow)
                ' The first control has the focus; five tabs reach 終了.
                XDoTool("sleep 1 windowfocus --sync " & sWindow & " key Tab Tab Tab Tab Tab space")
                ' 終了 must end the process itself, with exit code 0, within 20 seconds.
                Assert.True(tool.WaitForExit(20000), "the program did not end")
                Assert.Equal(0, tool.ExitCode)
            Finally
                ' Kills a tool left running after a failed assertion so it does not outlive the
                ' test.
                If Not tool.HasExited Then tool.Kill()
            End Try
        End Using
    End Sub

    Private Shared Function XDoTool(ByVal sArgs As String) As String
        ' Reads all of xdotool's output before the process is disposed, and returns it as
        ' newline-separated window ids.
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return tool.StandardOutput.ReadToEnd()
        End Using
    End Function

End Class
