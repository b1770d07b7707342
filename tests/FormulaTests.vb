Imports System.Windows.Forms
Imports DLL_Personal_Setting
Imports Xunit

Public Class FormulaTests
    Inherits DbTest

    ' Group G1 holds formulas F1 (herbs H1, H2) and F2 (H1); group G2 holds F3 (H1); S2 has G3.
    Private Sub Seed()
        ' Group ids use the prefix HQ and nine digits; HQ-000000003 belongs to S2, so it shows
        ' whether a lookup is limited to one staff member.
        Exec("INSERT INTO cmp_Formula_group (cmpFormulaGrp_id, staff_id, cmpFormulaGrp_name, cmpFormulaGrp_order) VALUES " &
             "('HQ-000000001', 'S1', '感冒', 1), ('HQ-000000002', 'S1', '咳嗽', 2), ('HQ-000000003', 'S2', '頭痛', 1)")
        Exec("INSERT INTO cmp_Formula (cmpFormula_id, cmpFormulaGrp_id, cmpFormula_name) VALUES " &
             "('HQ-000000011', 'HQ-000000001', '桂枝湯'), ('HQ-000000012', 'HQ-000000001', '麻黃湯'), ('HQ-000000013', 'HQ-000000002', '止嗽散'), ('HQ-000000014', 'HQ-000000003', '川芎茶調散')")
        ' Formula HQ-000000011 has two herbs and each other formula has one, so S1 owns four
        ' detail rows and S2 owns one.
        Exec("INSERT INTO cmp_Formula_detail (cmpFormula_id, herb_id, cmpFormulaDtl_name_tc, cmpFormulaDtl_name_en_lt, cmpFormulaDtl_name_en_py, cmpFormulaDtl_brand_tc, cmpFormulaDtl_qty, cmpFormulaDtl_unit_tc, cmpFormulaDtl_remark) VALUES " &
             "('HQ-000000011', 'H1', '當歸', 'Radix Angelicae Sinensis', 'Danggui', '農本方', 9, '克', '先煎'), ('HQ-000000011', 'H2', '甘草', 'Radix Glycyrrhizae', 'Gancao', '仁和', 3, '錢', ''), " &
             "('HQ-000000012', 'H1', '當歸', '', '', '農本方', 6, '克', ''), ('HQ-000000013', 'H1', '當歸', '', '', '農本方', 6, '克', ''), ('HQ-000000014', 'H2', '甘草', '', '', '仁和', 3, '錢', '')")
    End Sub

    ''' <summary>
    ''' Each case runs the same layout with one language and gives the headers expected in that
    ''' language.
    ''' </summary>
    <Theory>
    <InlineData("tc", "名稱", "名稱", "名稱", "品牌")>
    <InlineData("sc", "名称", "名称", "名称", "品牌")>
    <InlineData("en", "Group Name", "Name", "Item Name", "Brand")>
    Public Sub Grid_layouts_show_the_loaded_values_under_headers_in_each_language(ByVal psLang As String, ByVal psGrp As String, ByVal psList As String, ByVal psName As String, ByVal psBrand As String)
        Seed()
        Dim ps As New clsPersonalSetting(psLang, 0)
        Dim grdGrp As DataGridView = NewGrid(), grdList As DataGridView = NewGrid(), grdDtl As DataGridView = NewGrid(), grdPres As DataGridView = NewGrid()
        ps.AddCMPPresFormulaGrpColumns(grdGrp)
        ps.AddCMPPresFormulalListColumns(grdList)
        ' The "lt" argument picks which English name column the detail grid shows when the
        ' instance language is en.
        ps.AddCMPPresFormulalDtlColumns(grdDtl, "lt")
        Dim sBrands() As String = Nothing, sUnits() As String = Nothing, sPreps() As String = Nothing
        ' The three ByRef arrays are filled by the same calls that supply the combo columns'
        ' lists, so the assertions below can compare the column items with them.
        ps.AddPresDetailColumns(grdPres, ps.RefreshColumnBrand(sBrands), ps.RefreshColumnUnit(sUnits), "py", "0", ps.getPresPreparation(sPreps))
        grdGrp.DataSource = ps.CMPPresFormulaGroup("S1").DataView
        grdList.DataSource = ps.CMPPresFormulaList("S1").DataView
        grdDtl.DataSource = ps.CMPPresFormulaDtl("S1").DataView
        grdPres.DataSource = ps.RefreshPresDtl("HQ-000000011").DataView

        Assert.Equal(psGrp, grdGrp.Columns("cmpFormulaGrp_name").HeaderText)
        Assert.Equal("感冒", grdGrp.Rows(0).Cells("cmpFormulaGrp_name").Value)
        Assert.Equal(psList, grdList.Columns("cmpFormula_name").HeaderText)
        Assert.Equal("桂枝湯", grdList.Rows(0).Cells("cmpFormula_name").Value)
        ' In English the visible name column follows the "lt" argument; in the Chinese cases it
        ' follows the language suffix.
        Dim sName As String = If(psLang = "en", "cmpFormulaDtl_name_en_lt", "cmpFormulaDtl_name_" & psLang)
        Assert.Equal(psName, grdDtl.Columns(sName).HeaderText)
        Assert.True(grdDtl.Columns(sName).Visible)
        ' A quantity stored as 9 is shown as "9.00", with two decimals.
        Assert.Contains("9.00", GridValues(grdDtl, "cmpFormulaDtl_qty"))
        If psLang = "en" Then Assert.True(grdPres.Columns("cmpFormulaDtl_name_en_py").Visible)
        Dim colBrand = CType(grdPres.Columns("cmpFormulaDtl_brand_" & psLang), DataGridViewComboBoxColumn)
        Assert.Equal(psBrand, colBrand.HeaderText)
        Assert.Equal(sBrands, colBrand.Items.Cast(Of String).ToArray())
        Assert.Equal(sUnits, CType(grdPres.Columns("cmpFormulaDtl_unit_" & psLang), DataGridViewComboBoxColumn).Items.Cast(Of String).ToArray())
        Assert.Equal(sPreps, CType(grdPres.Columns("cmpFormulaDtl_remark"), DataGridViewComboBoxColumn).Items.Cast(Of String).ToArray())
        ' F1 uses H1 and H2, whose stock DbTest seeds as 120.5 and 8; both are shown with two
        ' decimals.
        Assert.Equal({"120.50", "8.00"}, GridValues(grdPres, "currentStk_herb_stk"))
    End Sub

    <Fact>
    Public Sub Loads_give_that_staffs_templates_the_herbs_with_stock_and_the_highest_ids()
        Dim ps As New clsPersonalSetting("tc", 0)
        ' With no formula rows at all, both lookups return "0" rather than an id.
        Assert.Equal("0", ps.CMPMAXPresFormulaGroup())
        Assert.Equal("0", ps.CMPMAXPresFormulaList())
        Seed()

        ' S1 owns two groups, three formulas (11, 12, 13) and four detail rows; S2's group,
        ' formula and herb are left out.
        Assert.Equal(2, ps.CMPPresFormulaGroup("S1").DataTable.Rows.Count)
        Assert.Equal(3, ps.CMPPresFormulaList("S1").DataTable.Rows.Count)
        Assert.Equal(4, ps.CMPPresFormulaDtl("S1").DataTable.Rows.Count)
        Dim dtPres As DataTable = ps.RefreshPresDtl("HQ-000000011").DataTable
        Assert.Equal({"H1|120.50", "H2|8.00"}, dtPres.Rows.Cast(Of DataRow).Select(Function(r) r("herb_id") & "|" & r("currentStk_herb_stk")))
        ' The highest group id belongs to S2, so this lookup spans all staff rather than one staff
        ' member.
        Assert.Equal("HQ-000000003", ps.CMPMAXPresFormulaGroup())
        Assert.Equal("HQ-000000014", ps.CMPMAXPresFormulaList())
    End Sub

    <Fact>
    Public Sub bSaveCMPFromula_stores_new_rows_with_linked_ids_and_saves_edits()
        Seed()
        Dim ps As New clsPersonalSetting("tc", 0)
        Dim dbGrp = ps.CMPPresFormulaGroup("S1"), dbList = ps.CMPPresFormulaList("S1"), dbDtl = ps.CMPPresFormulaDtl("S1")
        ' New rows carry temporary ids "1" and "2"; the save must replace them with real ids and
        ' carry those ids into the child rows.
        AddRow(dbGrp.DataTable, "cmpFormulaGrp_id", "1", "staff_id", "S1", "cmpFormulaGrp_name", "新組一")
        AddRow(dbGrp.DataTable, "cmpFormulaGrp_id", "2", "staff_id", "S1", "cmpFormulaGrp_name", "新組二")
        FindRow(dbGrp.DataTable, "cmpFormulaGrp_id", "HQ-000000001")("cmpFormulaGrp_name") = "傷風"
        ' This formula points to the temporary group "2"; after the save that group is
        ' HQ-000000005 (the highest id 3 plus two), and the formula must point there.
        AddRow(dbList.DataTable, "cmpFormula_id", "1", "cmpFormulaGrp_id", "2", "cmpFormula_name", "新方")
        AddRow(dbList.DataTable, "cmpFormula_id", "2", "cmpFormulaGrp_id", "HQ-000000002", "cmpFormula_name", "舊組新方")
        ' Both herbs belong to temporary formula "1", which becomes HQ-000000015 because the
        ' highest formula id before the save was 14.
        AddRow(dbDtl.DataTable, "cmpFormula_id", "1", "herb_id", "H1", "cmpFormulaDtl_qty", 5)
        AddRow(dbDtl.DataTable, "cmpFormula_id", "1", "herb_id", "H2", "cmpFormulaDtl_qty", 2)
        ' Changing the quantity of an existing detail row must be saved as an update; the row is
        ' read back as 7.50.
        dbDtl.DataTable.Select("cmpFormula_id = 'HQ-000000012'")(0)("cmpFormulaDtl_qty") = 7.5

        Assert.True(ps.bSaveCMPFromula(dbGrp, dbList, dbDtl, "S1", "HQ"))

        Assert.Equal({"HQ-000000001|傷風", "HQ-000000002|咳嗽", "HQ-000000003|頭痛", "HQ-000000004|新組一", "HQ-000000005|新組二"},
                     Rows("SELECT cmpFormulaGrp_id, cmpFormulaGrp_name FROM cmp_Formula_group ORDER BY 1"))
        ' Temporary formula "2" becomes HQ-000000016 and keeps its real group HQ-000000002
        ' unchanged.
        Assert.Equal({"HQ-000000015|HQ-000000005|新方", "HQ-000000016|HQ-000000002|舊組新方"},
                     Rows("SELECT cmpFormula_id, cmpFormulaGrp_id, cmpFormula_name FROM cmp_Formula WHERE cmpFormula_id > 'HQ-000000014' ORDER BY 1"))
        Assert.Equal({"HQ-000000012|H1|7.50", "HQ-000000015|H1|5.00", "HQ-000000015|H2|2.00"},
                     Rows("SELECT cmpFormula_id, herb_id, cmpFormulaDtl_qty FROM cmp_Formula_detail WHERE cmpFormula_id IN ('HQ-000000012', 'HQ-000000015') ORDER BY 1, 2"))
    End Sub

    <Fact>
    Public Sub bSaveCMPFromula_deletes_only_what_was_deleted()
        Seed()
        Dim ps As New clsPersonalSetting("tc", 0)
        Dim dbGrp = ps.CMPPresFormulaGroup("S1"), dbList = ps.CMPPresFormulaList("S1"), dbDtl = ps.CMPPresFormulaDtl("S1")
        ' Only one of F1's two herbs is deleted, so F1 and its H1 row must survive.
        dbDtl.DataTable.Select("cmpFormula_id = 'HQ-000000011' AND herb_id = 'H2'")(0).Delete()
        FindRow(dbList.DataTable, "cmpFormula_id", "HQ-000000012").Delete()
        ' Group HQ-000000002 is deleted without first deleting its formula HQ-000000013.
        FindRow(dbGrp.DataTable, "cmpFormulaGrp_id", "HQ-000000002").Delete()

        Assert.True(ps.bSaveCMPFromula(dbGrp, dbList, dbDtl, "S1", "HQ"))

        Assert.Equal({"HQ-000000001", "HQ-000000003"}, Rows("SELECT cmpFormulaGrp_id FROM cmp_Formula_group ORDER BY 1"))
        ' HQ-000000013 and its herb are gone after the save, although only their group row was
        ' deleted; S2's formula HQ-000000014 stays.
        Assert.Equal({"HQ-000000011", "HQ-000000014"}, Rows("SELECT cmpFormula_id FROM cmp_Formula ORDER BY 1"))
        Assert.Equal({"HQ-000000011|H1", "HQ-000000014|H2"}, Rows("SELECT cmpFormula_id, herb_id FROM cmp_Formula_detail ORDER BY 1, 2"))
    End Sub

    <Fact>
    Public Sub bSaveCMPFromula_keeps_nothing_when_a_statement_fails()
        Seed()
        Dim ps As New clsPersonalSetting("en", 0)
        Dim dbGrp = ps.CMPPresFormulaGroup("S1"), dbList = ps.CMPPresFormulaList("S1"), dbDtl = ps.CMPPresFormulaDtl("S1")
        AddRow(dbGrp.DataTable, "cmpFormulaGrp_id", "1", "staff_id", "S1", "cmpFormulaGrp_name", "新組")
        ' This detail row repeats the pair HQ-000000011 and H1 that is already stored; the test
        ' expects it to make the save fail.
        AddRow(dbDtl.DataTable, "cmpFormula_id", "HQ-000000011", "herb_id", "H1")
        Dim sCaption As String = Nothing

        Assert.False(WithMessage(Function() ps.bSaveCMPFromula(dbGrp, dbList, dbDtl, "S1", "HQ"), sCaption))

        ' The English instance captions the error box "Error".
        Assert.Equal("Error", sCaption)
        ' Three groups means the new group's insert was not kept either, so one failed statement
        ' discards the whole save.
        Assert.Equal(3, Rows("SELECT * FROM cmp_Formula_group").Count)
    End Sub

End Class
