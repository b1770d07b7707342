Imports System.Windows.Forms
Imports DLL_Personal_Setting
Imports Xunit

Public Class CMPWordTests
    Inherits DbTest

    ''' <summary>
    ''' Seeds seven phrases: S1 gets four, one under 病名 and three whose types are the spellings
    ''' Pulse, 脉诊 and 脈診, which filterCMPWord treats as one category; S2 gets a single Tongue
    ''' phrase; S3 gets two.
    ''' </summary>
    Private Sub Seed()
        For Each row In {"S1|病名|感冒", "S1|Pulse|浮脈", "S1|脉诊|沉脉", "S1|脈診|弦脈", "S2|Tongue|紅舌", "S3|病名|感冒", "S3|Pulse|浮脈"}
            Dim v() As String = row.Split("|"c)
            ' Exec binds the values to @p0, @p1 and @p2 in the order given, so v(0) to v(2) land
            ' in staff_id, type and content.
            Exec("INSERT INTO cmp_word_frequency (staff_id, cmpWord_type, cmpWord_content) VALUES (@p0, @p1, @p2)", v(0), v(1), v(2))
        Next
    End Sub

    <Fact>
    Public Sub fetchCMPWordGrp_lists_each_category_once_with_placeholders_in_the_instance_language()
        Seed()
        Dim grd As DataGridView = NewGrid()
        ' S3 stores only 病名 and Pulse, yet the grid is expected to show six types: each stored
        ' type once, plus four further categories in simplified Chinese because the instance was
        ' built with "sc".
        Call New clsCMPWord("sc", 0).fetchCMPWordGrp(grd, "S3")

        Dim types As List(Of String) = GridValues(grd, "cmpWord_type")
        ' Both lists are sorted ordinally so the assertion checks which types appear, not the
        ' order the grid lists them in.
        types.Sort(StringComparer.Ordinal)
        Dim expected As New List(Of String) From {"病名", "Pulse", "现病史", "舌诊", "证型", "治则治法"}
        expected.Sort(StringComparer.Ordinal)
        Assert.Equal(expected, types)
        Assert.Equal("类别", grd.Columns("cmpWord_type").HeaderText)
    End Sub

    <Fact>
    Public Sub fetchCMPWordContent_shows_that_staffs_phrases_only()
        Seed()
        Dim grd As DataGridView = NewGrid()
        Call New clsCMPWord("en", 0).fetchCMPWordContent(grd, "S2")

        ' S2 has only one seeded phrase, so S1's and S3's rows must be kept out of the grid.
        Assert.Equal({"紅舌"}, GridValues(grd, "cmpWord_content"))
        Assert.Equal("Content", grd.Columns("cmpWord_content").HeaderText)
    End Sub

    <Fact>
    Public Sub filterCMPWord_matches_all_three_spellings_and_an_unknown_type_shows_all()
        Seed()
        Dim words As New clsCMPWord("tc", 0)
        Dim grd As DataGridView = NewGrid()
        words.fetchCMPWordContent(grd, "S1")
        ' The grid is bound to this DataView, so filtering dv changes which rows the grid shows.
        Dim dv As DataView = grd.DataSource

        words.filterCMPWord("Pulse", dv)
        ' The 3 rows are S1's three pulse spellings; its 病名 row is hidden.
        Assert.Equal(3, grd.Rows.Count)
        words.filterCMPWord("unknown", dv)
        ' An unknown type leaves the view unfiltered, so all four of S1's rows return.
        Assert.Equal(4, grd.Rows.Count)
    End Sub

    <Fact>
    Public Sub modifyCMPWordContent_adds_edits_and_deletes_rows_of_the_grid()
        Seed()
        Dim words As New clsCMPWord("tc", 0)
        Dim grd As DataGridView = NewGrid()
        words.fetchCMPWordContent(grd, "S1")
        Dim dv As DataView = grd.DataSource

        ' ADD appends a fifth row to the bound view.
        Assert.True(words.modifyCMPWordContent(0, "病名", "頭痛", "S1", dv, "ADD"))
        Assert.Contains("頭痛", GridValues(grd, "cmpWord_content"))

        words.EditMode = True
        ' With EditMode on, EDIT overwrites the content of grid row 0 in place.
        Assert.True(words.modifyCMPWordContent(0, "病名", "咳嗽", "S1", dv, "EDIT"))
        Assert.Equal("咳嗽", grd.Rows(0).Cells("cmpWord_content").Value)

        words.EditMode = False
        ' DEL removes row 0, which now holds 咳嗽, leaving the three pulse rows and 頭痛.
        Assert.True(words.modifyCMPWordContent(0, "病名", "咳嗽", "S1", dv, "DEL"))
        Assert.DoesNotContain("咳嗽", GridValues(grd, "cmpWord_content"))
        Assert.Equal(4, grd.Rows.Count)
    End Sub

    <Fact>
    Public Sub modifyCMPWordContent_refuses_blank_and_duplicate_phrases_with_a_message_in_the_instance_language()
        Seed()
        Dim grd As DataGridView = NewGrid()
        Dim en As New clsCMPWord("en", 0)
        en.fetchCMPWordContent(grd, "S1")
        Dim dv As DataView = grd.DataSource
        Dim sCaption As String = Nothing

        ' A phrase of only spaces counts as blank and is refused; the English instance captions
        ' its message "Information".
        Assert.False(WithMessage(Function() en.modifyCMPWordContent(0, "病名", "  ", "S1", dv, "ADD"), sCaption))
        Assert.Equal("Information", sCaption)

        Dim tc As New clsCMPWord("tc", 0)
        ' Fetching again rebinds the grid to a new DataView, so dv must be read again before
        ' further calls use it.
        tc.fetchCMPWordContent(grd, "S1")
        dv = grd.DataSource
        ' 感冒 is already one of S1's phrases, so ADD is refused and the row count stays at 4.
        Assert.False(WithMessage(Function() tc.modifyCMPWordContent(0, "病名", "感冒", "S1", dv, "ADD"), sCaption))
        Assert.Equal("提示", sCaption)
        Assert.Equal(4, grd.Rows.Count)

        ' In edit mode the row being edited is left out of the check, so its own text passes.
        tc.EditMode = True
        Assert.True(tc.modifyCMPWordContent(0, "病名", "感冒", "S1", dv, "EDIT"))

        ' Two phrases added before a save get different ids, so editing the second to the first's
        ' text is still a duplicate.
        tc.EditMode = False
        tc.modifyCMPWordContent(0, "病名", "頭痛", "S1", dv, "ADD")
        tc.modifyCMPWordContent(0, "病名", "咳嗽", "S1", dv, "ADD")
        tc.EditMode = True
        ' After the two adds the grid holds six rows, 頭痛 at index 4 and 咳嗽 at index 5; changing
        ' row 5 to 頭痛 would repeat row 4, so it is refused and row 5 keeps 咳嗽.
        Assert.False(WithMessage(Function() tc.modifyCMPWordContent(5, "病名", "頭痛", "S1", dv, "EDIT"), sCaption))
        Assert.Equal("咳嗽", grd.Rows(5).Cells("cmpWord_content").Value)
    End Sub

    <Fact>
    Public Sub saveCMPWord_writes_adds_edits_and_deletes_in_one_go_and_reload_shows_the_database()
        Seed()
        Dim words As New clsCMPWord("tc", 0)
        Dim grdGrp As DataGridView = NewGrid()
        Dim grd As DataGridView = NewGrid()
        words.fetchCMPWordGrp(grdGrp, "S1")
        words.fetchCMPWordContent(grd, "S1")
        Dim dv As DataView = grd.DataSource

        ' The new category 證型 does not exist for S1 yet; it should appear in the group grid only
        ' after the save and reload.
        words.modifyCMPWordContent(0, "證型", "風寒", "S1", dv, "ADD")
        words.modifyCMPWordContent(0, "證型", "風熱", "S1", dv, "ADD")
        words.EditMode = True
        words.modifyCMPWordContent(0, "病名", "傷風", "S1", dv, "EDIT")
        words.EditMode = False
        ' Deleting row 1 removes 浮脈, leaving pending one edit, two adds and one delete for
        ' bHasChange to report.
        words.modifyCMPWordContent(1, "Pulse", "浮脈", "S1", dv, "DEL")
        Assert.True(words.bHasChange())

        Assert.True(words.saveCMPWord("S1"))
        words.reloadCMPWord()

        Assert.False(words.bHasChange())
        Dim stored As List(Of String) = Rows("SELECT cmpWord_content FROM cmp_word_frequency WHERE staff_id = 'S1' ORDER BY cmpWord_id")
        ' The edited row keeps its id, so 傷風 sorts first; 浮脈 is gone; the two adds get ids above
        ' the seeded rows, so they come last in the order they were added.
        Assert.Equal({"傷風", "沉脉", "弦脈", "風寒", "風熱"}, stored)
        ' After reloadCMPWord the content grid lists the stored rows in the same order as the
        ' database.
        Assert.Equal(stored, GridValues(grd, "cmpWord_content"))
        ' The group grid was bound before the save, yet it now lists 證型, so the reload refreshes
        ' it as well.
        Assert.Contains("證型", GridValues(grdGrp, "cmpWord_type"))
    End Sub

End Class
