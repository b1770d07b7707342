Imports DLL_Personal_Setting
Imports Xunit

Public Class LookupTests
    Inherits DbTest

    ''' <summary>
    ''' Converts every value to text so DBNull and numbers compare with plain strings.
    ''' </summary>
    Private Shared Function Column(ByVal pdt As DataTable, ByVal psField As String) As String()
        Return pdt.Rows.Cast(Of DataRow).Select(Function(r) r(psField).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub RefreshItemList_orders_as_asked_with_the_english_name_asked()
        Dim ps As New clsPersonalSetting("tc", 0)

        ' Asking for "lt" fills herb_eng_name with the Latin names, such as Colla Corii Asini for
        ' H3.
        Dim dt As DataTable = ps.RefreshItemList(1, 1, "S1", "lt").DataTable
        Assert.Equal({"阿'膠", "當歸", "甘草"}, Column(dt, "herb_chi_name"))
        Assert.Equal("Colla Corii Asini", dt.Rows(0)("herb_eng_name"))

        ' With 0, 0 the rows come in herb_id order, and "py" fills herb_eng_name with the pinyin
        ' names.
        dt = ps.RefreshItemList(0, 0, "S1", "py").DataTable
        Assert.Equal({"H1", "H2", "H3"}, Column(dt, "herb_id"))
        Assert.Equal({"Danggui", "Gancao", "Ejiao"}, Column(dt, "herb_eng_name"))
        ' herb_brand_long comes from each herb's brand id: H1 and H3 use brand 1 and H2 uses brand
        ' 2.
        Assert.Equal({"農本方", "仁和", "農本方"}, Column(dt, "herb_brand_long"))
    End Sub

    <Fact>
    Public Sub Brand_dictionary_and_function_lookups_give_their_rows()
        Dim ps As New clsPersonalSetting("tc", 0)

        Assert.Equal({"農本方", "仁和"}, Column(ps.RefreshItemBrand().DataTable, "herb_brand"))
        ' Only 農本方 is seeded with 1 in the last column of herb_brand, and it is the only default
        ' brand returned.
        Assert.Equal({"農本方"}, Column(ps.RefreshDefaultItemBrand().DataTable, "herb_brand"))
        Assert.Equal("TDS", ps.GetDictSet()(0)("dictSet_name"))
        Assert.Equal({"Personal Setting"}, Column(ps.RefreshFunction().DataTable, "function_name"))
    End Sub

    <Fact>
    Public Sub Column_lists_hold_the_fixed_labels_in_the_instance_language_before_the_stored_values()
        Dim sList() As String = Nothing

        ' The list starts with one fixed label in the instance language and then the two stored
        ' brands, so 農本方 appears twice.
        Assert.Equal({"農本方", "農本方", "仁和"}, New clsPersonalSetting("tc", 0).RefreshColumnBrand(sList))
        ' The three English fixed units come before the two units stored on the herbs.
        Assert.Equal({"g(Conc.)", "g", "qian", "克", "錢"}, New clsPersonalSetting("en", 0).RefreshColumnUnit(sList))
        Assert.Equal({"", "先煎", "后下"}, New clsPersonalSetting("sc", 0).getPresPreparation(sList))
        ' The ByRef array is filled with the same values the function returns.
        Assert.Equal({"", "先煎", "后下"}, sList)
    End Sub

    <Fact>
    Public Sub chkBrand_finds_an_items_id_flag_and_unit_and_gives_empty_for_an_unknown_pair()
        Dim ps As New clsPersonalSetting("tc", 0)
        Dim dv As DataView = ps.RefreshItemList(0, 0, "S1", "py").DataView
        Dim sItemNo As String = Nothing, bDispense As Boolean = False, sUnit As String = Nothing

        ' The returned id comes with the herb's flag and unit: H3 is seeded with flag 1 and 克,
        ' while H2 has flag 0 and 錢.
        Assert.Equal("H3", ps.chkBrand(dv, "阿'膠", "農本方", sItemNo, bDispense, sUnit))
        Assert.True(bDispense)
        Assert.Equal("克", sUnit)
        Assert.Equal("H2", ps.chkBrand(dv, "甘草", "仁和", sItemNo, bDispense, sUnit))
        Assert.False(bDispense)
        Assert.Equal("錢", sUnit)

        ' No herb pairs 甘草 with 農本方, so the id and sItemNo are both empty.
        Assert.Equal("", ps.chkBrand(dv, "甘草", "農本方", sItemNo, bDispense, sUnit))
        Assert.Equal("", sItemNo)
        ' The view passed in ends unfiltered with all three herbs, so chkBrand leaves no row
        ' filter behind.
        Assert.Equal("", dv.RowFilter)
        Assert.Equal(3, dv.Count)
    End Sub

    <Fact>
    Public Sub Brand_and_type_labels_come_in_the_language_asked()
        Dim ps As New clsPersonalSetting("en", 0)

        Assert.Equal("Renhe", ps.sFetchBrandByLang("仁和", "en"))
        Assert.Equal("農本方", ps.sFetchBrandByLang("Nong's", "tc"))
        ' A brand that is not found gives "All".
        Assert.Equal("All", ps.sFetchBrandByLang("Unknown", "tc"))
        Assert.Equal("单", ps.sFetchTypeByLang("Single", "sc"))
        ' An empty type gives "Combo" in English.
        Assert.Equal("Combo", ps.sFetchTypeByLang("", "en"))
    End Sub

    <Fact>
    Public Sub Strokes_and_pinyin_initials_come_from_the_chinese_characters()
        Dim ps As New clsPersonalSetting("tc", 0)

        ' 13 is the stroke count of the first character alone, and a leading Latin letter gives 1.
        Assert.Equal(13, ps.iItemStroke("當歸"))
        ' Each Chinese character gives one initial; digits and Latin letters give none, so "3號"
        ' gives "H" and "ABC" gives "".
        Assert.Equal("DG", ps.sItemPinyin("當歸"))
        Assert.Equal(1, ps.iItemStroke("A膠"))
        Assert.Equal("H", ps.sItemPinyin("3號"))
        Assert.Equal("", ps.sItemPinyin("ABC"))
    End Sub

    <Fact>
    Public Sub bSaveCMPSetting_saves_an_added_and_an_edited_setting()
        ' S2 starts with a stored setting, so the second save below must update a row, while S1
        ' has none and must be inserted.
        Exec("INSERT INTO personal_setting VALUES ('S2', 'HQ', 0, 0, 'py')")
        Dim ps As New clsPersonalSetting("tc", 0)

        Dim dbNew As DLL_Connection.clsDB = ps.PersonalSetting("S1")
        Assert.Equal(0, dbNew.DataTable.Rows.Count)
        AddRow(dbNew.DataTable, "staff_id", "S1", "setting_item_order", 1, "setting_item_sequence", 1, "setting_item_eng_name", "lt")
        Assert.True(ps.bSaveCMPSetting(dbNew, "S1", "HQ"))

        Dim dbOld As DLL_Connection.clsDB = ps.PersonalSetting("S2")
        dbOld.DataTable.Rows(0)("setting_item_eng_name") = "lt"
        ' Passing "KL" shows that the save writes the second column from this parameter and not
        ' from the loaded row.
        Assert.True(ps.bSaveCMPSetting(dbOld, "S2", "KL"))

        Assert.Equal({"S1|HQ|1|1|lt", "S2|KL|0|0|lt"}, Rows("SELECT * FROM personal_setting ORDER BY staff_id"))
    End Sub

End Class
