Imports ST_AddToListData
Imports ST_AddToListData.clsDefine

''' <summary>リスト追加: frmAddToList's worker merging a Ver1 CONV output into a Ver2 installation.</summary>
Public Class AddToListTests

    Private ReadOnly sVer1 As String = Ui.NewFolder()
    Private ReadOnly sVer2 As String = Ui.NewFolder()
    ''' <summary>
    ''' DATA/ is joined to the folder text, so sData ends with a separator as clsDataAccess
    ''' requires.
    ''' </summary>
    Private ReadOnly sData As String = sVer2 & "DATA/"

    ''' <summary>A Ver2 installation with maker max 0012 and customer max 0007, and a Ver1 output to add.</summary>
    Public Sub New()
        Table(sData, "MakerTbl", """0001"",""既存A""", """0012"",""既存B""")
        ' Ver2 data refers to its own maker 0012 from a panel and a customer, and customer 0007
        ' has no maker; the merge must leave these references as they are.
        Table(sData, "PanelTbl", """Q9"",""0012"",""1"",""2"",""3"",""4""")
        Table(sData, "KokyakuTbl", Kokyaku("0001", "0012"), Kokyaku("0007", ""))
        Table(sData, "SokuteiTbl", """0001"",""20230101"",""OLD.csv"",""AB""")
        Csv(sVer2 & "CSV/0001/20230101/OLD.csv")

        Dim sConv As String = sVer1 & "CONV/"
        ' The second maker name holds a comma and a doubled quote, so the file round trip must
        ' give back B,"社_ unchanged.
        Table(sConv, "MakerTbl", """0001"",""A社_""", """0003"",""B,""""社_""")
        Table(sConv, "PanelTbl", """P1_"",""0003"",""8.5"",""-1"",""0.25"",""0.75""")
        Table(sConv, "KokyakuTbl", Kokyaku("0001", "0003"), Kokyaku("0002", ""))
        Table(sConv, "SokuteiTbl", """0001"",""20240101"",""M01.csv"",""AB""", """0002"",""20240201"",""M02.csv"",""AB""")
        Csv(sConv & "0001/20240101/M01.csv")
        Csv(sConv & "0002/20240201/M02.csv")
    End Sub

    Private Shared Sub Table(ByVal sFolder As String, ByVal sName As String, ByVal ParamArray sLines() As String)
        Directory.CreateDirectory(sFolder)
        File.WriteAllLines(sFolder & sName & ".csv", sLines)
    End Sub

    Private Shared Function Kokyaku(ByVal sNo As String, ByVal sMaker As String) As String
        ' Fields follow KokyakuTbl's fourteen columns, with sMaker in position 10 as sPanelMaker;
        ' values are quoted but not escaped, so none may contain a quote.
        Return String.Join(",", {sNo, "客" & sNo, "ｷｬｸ", "", "", "", "", "", "", "", sMaker, "", "", "2021/01/01"}.Select(Function(s) """" & s & """"))
    End Function

    Private Shared Sub Csv(ByVal sFile As String)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        ' Each file holds its own path as text, so a copy shows which file it came from.
        File.WriteAllText(sFile, sFile)
    End Sub

    ''' <summary>Runs the merge as a user does: both folders, リスト追加, Yes.</summary>
    Private Function Merge() As Tuple(Of Boolean, Color, String)
        Return Ui.RunJob(Function() New frmAddToList, "btnAddToVer2", "txtDataOutputPathFromVer1", sVer1, "txtInstollPathForVer2", sVer2)
    End Function

    Private Function DataFiles() As String()
        ' Files are ordered by path and compared by content, so the check does not depend on the
        ' order GetFiles returns.
        Return Directory.GetFiles(sData).OrderBy(Function(s) s).Select(Function(s) File.ReadAllText(s)).ToArray()
    End Function

    <Fact>
    Public Sub Merge_shifts_Ver1_codes_past_Ver2_and_copies_the_csv_folders()
        Assert.False(Merge().Item1)

        Dim data As New clsDataAccess
        Dim makers As New ArrayList, panels As New ArrayList, kokyaku As New ArrayList, sokutei As New ArrayList
        Assert.True(data.SetMakerTbl(sData, makers) And data.SetPanelTbl(sData, panels) And
                    data.SetKokyakuTbl(sData, kokyaku) And data.SetSokuteiTbl(sData, sokutei))
        ' Ver1 maker codes are raised by Ver2's maximum 12, not renumbered in a row: 0001 becomes
        ' 0013 and 0003 becomes 0015, leaving 0014 unused.
        Assert.Equal({"0001 既存A", "0012 既存B", "0013 A社_", "0015 B,""社_"},
                     makers.Cast(Of PANEL_MAKER).Select(Function(m) m.sPanelMaker & " " & m.sPanelMakerName))
        ' Panel P1_ follows its maker from 0003 to 0015, while Ver2's Q9 keeps 0012.
        Assert.Equal({"Q9 0012", "P1_ 0015"}, panels.Cast(Of PANEL).Select(Function(p) p.sPanelKata & " " & p.sPanelMaker))
        Assert.Equal(0.25F, CType(panels(1), PANEL).fTyokuretu)
        ' Customers are raised by Ver2's maximum 7 (0001 to 0008, 0002 to 0009), and a blank maker
        ' code stays blank instead of being shifted.
        Assert.Equal({"0001 0012", "0007 ", "0008 0015", "0009 "},
                     kokyaku.Cast(Of KOKYAKU).Select(Function(k) k.sKokyakuNo & " " & k.sPanelMaker))
        ' Ver2's rows come first, then Ver1's in file order under the new customer codes.
        Assert.Equal({"0001 OLD.csv", "0008 M01.csv", "0009 M02.csv"},
                     sokutei.Cast(Of KEISOKU_DATA).Select(Function(k) k.sCode & " " & k.sFileName))
        ' The folders are copied under the new codes; Ver2's own 0001 keeps only its own files.
        Assert.Equal({"20230101"}, Directory.GetDirectories(sVer2 & "CSV/0001").Select(Function(s) Path.GetFileName(s)))
        ' Folders are copied under the new customer code, CONV/0001 to CSV/0008, keeping the date
        ' folder and file name.
        Assert.Equal(sVer1 & "CONV/0001/20240101/M01.csv", File.ReadAllText(sVer2 & "CSV/0008/20240101/M01.csv"))
        Assert.Equal(sVer1 & "CONV/0002/20240201/M02.csv", File.ReadAllText(sVer2 & "CSV/0009/20240201/M02.csv"))
    End Sub

    <Fact>
    Public Sub Ver2_makers_shift_the_maker_references_even_without_Ver2_panels_or_customers()
        ' With empty Ver2 panel and customer tables the customer shift is 0 (MaxCode gives
        ' "0000"), but the maker shift is still 12 from MakerTbl.
        Table(sData, "PanelTbl")
        Table(sData, "KokyakuTbl")

        Assert.False(Merge().Item1)

        Dim data As New clsDataAccess
        Dim panels As New ArrayList, kokyaku As New ArrayList
        Assert.True(data.SetPanelTbl(sData, panels) And data.SetKokyakuTbl(sData, kokyaku))
        Assert.Equal({"P1_ 0015"}, panels.Cast(Of PANEL).Select(Function(p) p.sPanelKata & " " & p.sPanelMaker))
        Assert.Equal({"0001 0015", "0002 "}, kokyaku.Cast(Of KOKYAKU).Select(Function(k) k.sKokyakuNo & " " & k.sPanelMaker))
    End Sub

    <Fact>
    Public Sub Missing_Ver2_tables_are_named_in_one_message_and_DATA_is_left_alone()
        ' Two of the four Ver2 tables are removed; both names must appear in one message.
        File.Delete(sData & "MakerTbl.csv")
        File.Delete(sData & "KokyakuTbl.csv")
        Dim before As String() = DataFiles()

        Assert.Equal(Tuple.Create(True, Color.Red, "メーカ情報、顧客情報の設定で失敗しました。"), Merge())
        Assert.Equal(before, DataFiles())
    End Sub

    <Fact>
    Public Sub A_missing_Ver1_folder_stops_the_run_before_DATA_is_saved()
        ' Folder 0001 is copied before 0002 is found missing, so CSV/0008 exists while the DATA
        ' files stay unchanged.
        Directory.Delete(sVer1 & "CONV/0002", True)
        Dim before As String() = DataFiles()

        Dim message As Tuple(Of Boolean, Color, String) = Merge()

        Assert.Equal(Tuple.Create(True, Color.Red), Tuple.Create(message.Item1, message.Item2))
        Assert.EndsWith("0002　のコピーに失敗しました。", message.Item3)
        Assert.Equal(before, DataFiles())
        Assert.True(File.Exists(sVer2 & "CSV/0008/20240101/M01.csv"))
    End Sub

    <Fact>
    Public Sub A_code_that_is_not_a_number_ends_the_run_with_the_message_in_red()
        ' A Ver1 maker code that is not a number replaces the table; the message must name it and
        ' DATA must stay unchanged.
        Table(sVer1 & "CONV/", "MakerTbl", """A1"",""A社_""")
        Dim before As String() = DataFiles()

        Dim message As Tuple(Of Boolean, Color, String) = Merge()

        Assert.True(message.Item1)
        Assert.Equal(Color.Red, message.Item2)
        Assert.Contains("A1", message.Item3)
        Assert.Equal(before, DataFiles())
    End Sub

End Class
