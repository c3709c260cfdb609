Imports ST_DBDataWrite
Imports ST_DBDataWrite.clsDefine

''' <summary>DBデータ書き出し: frmDBWrite's worker reading the stand-in through clsSqlmdl.</summary>
Public Class DBWriteTests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' One StandIn is shared by every test in this class through IClassFixture, so the tests share
    ''' one database file and one server process.
    ''' </summary>
    Private ReadOnly db As StandIn
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test writes into its own
    ''' empty temporary folder, whose path ends with the separator.
    ''' </summary>
    Private ReadOnly sOut As String = Ui.NewFolder()
    ''' <summary>
    ''' The export writes its tables and CSV tree under this CONV subfolder of the output folder,
    ''' and the read-back and the cleanup checks look here.
    ''' </summary>
    Private ReadOnly sConv As String = sOut & "CONV" & Path.DirectorySeparatorChar

    ''' <summary>
    ''' Reset drops and recreates the four tables, so each test starts from empty tables whatever
    ''' earlier tests inserted.
    ''' </summary>
    Public Sub New(ByVal standIn As StandIn)
        db = standIn
        db.Reset()
    End Sub

    Private Sub AddKokyaku(ByVal sNo As String, ByVal sName As String, ByVal sMaker As String, ByVal sKata As String)
        ' Only the number, name, maker code and panel type vary, as parameters @p0 to @p3. The
        ' other columns are fixed literals, with NULL in the fifth column.
        db.Exec("INSERT INTO M_顧客情報 VALUES (@p0, @p1, 'ｶﾅ', '屋根', NULL, '100-0001', '東京都', '03-1', '03-2', 'a@b', @p2, @p3, 'パワ', '2020/01/01')",
                sNo, sName, sMaker, sKata)
    End Sub

    Private Sub AddKeisoku(ByVal sNo As String, ByVal sDay As String, ByVal sFile As String, ByVal csv As Byte())
        ' The CSV content goes in as a byte array parameter, so the test can later compare the
        ' exported file byte for byte.
        db.Exec("INSERT INTO T_計測管理 VALUES (@p0, @p1, @p2, @p3, 'AB', '2024/01/02')", sNo, sDay, sFile, csv)
    End Sub

    ''' <summary>Runs the export as a user does: output folder, DBデータ書き出し, Yes.</summary>
    Private Function Export() As Tuple(Of Boolean, Color, String)
        ' Types sOut into txtDbOutputPath and runs the job. Item1 is whether lblMsg is visible,
        ' Item2 its colour and Item3 its text.
        Return Ui.RunJob(Function() New frmDBWrite, "btnWriteDB", "txtDbOutputPath", sOut)
    End Function

    <Fact>
    Public Sub Export_renumbers_codes_without_gaps_and_writes_tables_and_csv_files()
        ' Mixes a comma, CR LF, a zero byte and high bytes, so any text conversion during export
        ' would change the file.
        Dim csv1 As Byte() = {&H61, &H2C, &H62, 13, 10, 0, &HFF, &H81}
        ' Covers every byte value in turn over 9000 bytes, so the copy must be exact across more
        ' than a few kilobytes.
        Dim csv2 As Byte() = Enumerable.Range(0, 9000).Select(Function(i) CByte(i Mod 256)).ToArray()
        ' The maker codes skip 0002, and the second name holds a comma and a double quote that
        ' must survive the CSV table.
        db.Exec("INSERT INTO M_パネルメーカー VALUES ('0001', 'A社'), ('0003', 'B,""社')")
        db.Exec("INSERT INTO M_パネル情報 VALUES ('P1', '0003', 8.5, NULL, 0.25, 0.75)")
        AddKokyaku("0002", "山田", "0003", "P1")
        AddKokyaku("0004", "佐藤", "0001", "")
        AddKeisoku("0002", "20240101", "M01_AB12.csv", csv1)
        AddKeisoku("0002", "20240105", "M02_AB12.csv", csv2)
        AddKeisoku("0004", "20240201", "M03_AB12.csv", csv1)

        ' A hidden message label means the job succeeded.
        Assert.False(Export().Item1)

        Dim data As New clsDataAccess
        Dim makers As New ArrayList, panels As New ArrayList, kokyaku As New ArrayList, sokutei As New ArrayList
        ' The And operator, unlike AndAlso, calls all four readers even if one returns False.
        Assert.True(data.SetMakerTbl(sConv, makers) And data.SetPanelTbl(sConv, panels) And
                    data.SetKokyakuTbl(sConv, kokyaku) And data.SetSokuteiTbl(sConv, sokutei))
        ' 0003 is renumbered to 0002 so the codes have no gap. Each name comes back with a
        ' trailing underscore.
        Assert.Equal({"0001 A社_", "0002 B,""社_"}, makers.Cast(Of PANEL_MAKER).Select(Function(m) m.sPanelMaker & " " & m.sPanelMakerName))
        Dim panel As PANEL = CType(panels(0), PANEL)
        Assert.Equal({"P1_", "0002"}, {panel.sPanelKata, panel.sPanelMaker})
        ' The NULL fourth column of M_パネル情報 comes back as -1.
        Assert.Equal({8.5F, -1.0F, 0.25F, 0.75F}, {panel.fTanraku, panel.fKaihou, panel.fTyokuretu, panel.fKyokusen})
        ' Customers 0002 and 0004 become 0001 and 0002. 山田's maker follows its renumbering from
        ' 0003 to 0002. An empty panel type stays empty with no underscore, and sSettibi is empty
        ' in both rows.
        Assert.Equal({"0001 山田_ 0002 P1_ ", "0002 佐藤_ 0001  "}, kokyaku.Cast(Of KOKYAKU).Select(
                     Function(k) k.sKokyakuNo & " " & k.sKokyakuName & " " & k.sPanelMaker & " " & k.sPanelKata & " " & k.sSettibi))
        ' Two measurements belong to old customer 0002, now 0001, and one belongs to 0004, now
        ' 0002.
        Assert.Equal({"0001", "0001", "0002"}, sokutei.Cast(Of KEISOKU_DATA).Select(Function(k) k.sCode).OrderBy(Function(s) s))
        ' Each file lands at new customer code, then measurement day, then original file name.
        Assert.Equal(csv1, File.ReadAllBytes(sConv & "0001/20240101/M01_AB12.csv"))
        Assert.Equal(csv2, File.ReadAllBytes(sConv & "0001/20240105/M02_AB12.csv"))
        Assert.Equal(csv1, File.ReadAllBytes(sConv & "0002/20240201/M03_AB12.csv"))
    End Sub

    ''' <summary>A failed query, and a maker code that is not a number (an exception in the worker).</summary>
    <Theory>
    <InlineData("DROP TABLE M_パネルメーカー", "M_パネルメーカー")>
    <InlineData("INSERT INTO M_パネルメーカー VALUES ('A1', 'A社')", """A1""")>
    Public Sub A_failure_shows_its_message_in_red_and_writes_nothing(ByVal sSQL As String, ByVal sInMessage As String)
        ' Dropping the table makes the export's query fail. A non-numeric maker code raises an
        ' exception in the worker, and the message quotes the bad value.
        db.Exec(sSQL)

        Dim message As Tuple(Of Boolean, Color, String) = Export()

        Assert.True(message.Item1)
        Assert.Equal(Color.Red, message.Item2)
        Assert.Contains(sInMessage, message.Item3)
        ' Both failures must leave no CONV folder behind.
        Assert.False(Directory.Exists(sConv))
    End Sub

    ''' <summary>A file where a customer's CSV folder goes, or a folder where the maker table goes.</summary>
    <Theory>
    <InlineData("0001", "0001\20240101　の作成に失敗しました。")>
    <InlineData("MakerTbl.csv", "CONV\　の作成に失敗しました。")>
    Public Sub An_output_that_cannot_be_written_shows_its_message_and_removes_the_CONV_folder(ByVal sObstacle As String, ByVal sEnd As String)
        ' One row in each table gives the export something to write in both obstacle cases.
        db.Exec("INSERT INTO M_パネルメーカー VALUES ('0001', 'A社')")
        db.Exec("INSERT INTO M_パネル情報 VALUES ('P1', '0001', 1, 2, 3, 4)")
        AddKokyaku("0001", "山田", "0001", "P1")
        AddKeisoku("0001", "20240101", "M01_AB12.csv", {1})
        ' CONV is made beforehand so the obstacle can be placed inside it. The expected message
        ' names the path that could not be made.
        Directory.CreateDirectory(sConv)
        If sObstacle = "0001" Then
            File.WriteAllText(sConv & sObstacle, "a file where the customer's folder goes")
        Else
            Directory.CreateDirectory(sConv & sObstacle)
        End If

        Dim message As Tuple(Of Boolean, Color, String) = Export()

        Assert.Equal(Tuple.Create(True, Color.Red), Tuple.Create(message.Item1, message.Item2))
        Assert.EndsWith(sEnd, message.Item3)
        ' CONV is gone afterwards, even though the test created it before the export ran.
        Assert.False(Directory.Exists(sConv))
    End Sub

    <Fact>
    Public Sub A_measurement_whose_customer_was_deleted_is_found_with_no_name()
        AddKokyaku("0001", "山田", "0001", "")
        AddKeisoku("0001", "20240101", "M01_AB12.csv", {1})
        Dim sqlmdl As New clsSqlmdl
        ' The customer row is removed while its T_計測管理 row stays.
        Assert.True(sqlmdl.DeleteKokyakuInf("0001"))

        ' Presetting "?" proves that ChkKeisokuKanri overwrites the name, here with an empty
        ' string, when it still finds the measurement by day and file.
        Dim sName As String = "?"
        Assert.True(sqlmdl.ChkKeisokuKanri("20240101", "M01_AB12.csv", sName))
        Assert.Equal("", sName)
    End Sub

End Class
