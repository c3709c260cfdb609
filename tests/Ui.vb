Imports System.Threading

''' <summary>
''' Runs the forms on one UI thread with its message loop, as the program does, and answers the
''' modal windows (message box, folder browser) that a click opens.
''' </summary>
Friend Module Ui

    Private invoker As Control

    ''' <summary>
    ''' Runs body on the UI thread of the test run. WinForms on Mono posts the BackgroundWorker's
    ''' events to the thread that made the first control, so every form lives on that one thread.
    ''' </summary>
    Public Sub Run(ByVal body As Action)
        If invoker Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim thread As New Thread(Sub()
                                         invoker = New Control()
                                         invoker.CreateControl()
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
            thread.IsBackground = True
            thread.SetApartmentState(ApartmentState.STA)
            thread.Start()
            ready.WaitOne()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEvent(False)
        invoker.BeginInvoke(New MethodInvoker(Sub()
                                                  Try
                                                      body()
                                                  Catch ex As Exception
                                                      failure = ex
                                                  Finally
                                                      done.Set()
                                                  End Try
                                              End Sub))
        If Not done.WaitOne(120000) Then Throw New TimeoutException("the form did not finish")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString())
    End Sub

    ''' <summary>Clicks btn and, in the modal window that it opens, the button labelled sAnswer.</summary>
    Public Sub ClickAndAnswer(ByVal btn As Button, ByVal sAnswer As String, Optional ByVal check As Action(Of Form) = Nothing)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       Dim answer As Button = FindButton(f, sAnswer)
                                       If f.Modal AndAlso answer IsNot Nothing Then
                                           timer.Stop()
                                           If check IsNot Nothing Then check(f)
                                           answer.PerformClick()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        btn.PerformClick()
        timer.Dispose()
    End Sub

    Private Function FindButton(ByVal parent As Control, ByVal sText As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text = sText Then Return CType(c, Button)
            Dim inner As Button = FindButton(c, sText)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs a tool's job as a user does: types the folders (pairs of text box and value), clicks
    ''' sButton, answers Yes (No being the default) and waits for the worker. Returns the message.
    ''' </summary>
    Public Function RunJob(ByVal newForm As Func(Of Form), ByVal sButton As String, ByVal ParamArray sFolders() As String) As Tuple(Of Boolean, Color, String)
        Dim result As Tuple(Of Boolean, Color, String) = Nothing
        Run(Sub()
                Using form As Form = newForm()
                    form.Show()
                    For i As Integer = 0 To sFolders.Length - 1 Step 2
                        Find(Of TextBox)(form, sFolders(i)).Text = sFolders(i + 1)
                    Next
                    ClickAndAnswer(Find(Of Button)(form, sButton), "Yes", Sub(box) Assert.Equal("No", box.ActiveControl.Text))
                    WaitForWorker(form)
                    Dim label As Label = Find(Of Label)(form, "lblMsg")
                    result = Tuple.Create(label.Visible, label.ForeColor, label.Text)
                End Using
            End Sub)
        Return result
    End Function

    ''' <summary>Pumps messages until the worker has handed control back (終了 enabled again).</summary>
    Public Sub WaitForWorker(ByVal form As Form)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(10)
            If watch.Elapsed.TotalSeconds > 60 Then Throw New TimeoutException("the worker did not end")
        Loop Until Find(Of Button)(form, "btnEnd").Enabled
        Application.DoEvents()
    End Sub

    Public Function Find(Of T As Control)(ByVal form As Form, ByVal sName As String) As T
        Return CType(form.Controls.Find(sName, True)(0), T)
    End Function

    ''' <summary>A new empty folder; its path ends with the separator, as the forms' folders do.</summary>
    Public Function NewFolder() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "st_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(sPath)
        Return sPath
    End Function

End Module
