Imports System.Windows.Forms
Imports DLL_Personal_Setting
Imports Xunit

Public Class AcupunctureTests
    Inherits DbTest

    ' Group G1 holds templates A1 (points 1, 2) and A2 (point 1); G2 holds A3 (point 1); S2 has G3.
    Private Sub Seed()
        ' Group ids 1 to 3 and template ids 11 to 14 leave HQ-000000003 and HQ-000000014 as the
        ' table maxima, and the save tests derive their expected new ids from these.
        Exec("INSERT INTO cmp_acupoint_group (cmpAcupGrp_id, staff_id, cmpAcupGrp_name, cmpAcupGrp_order) VALUES " &
             "('HQ-000000001', 'S1', '頸痛', 1), ('HQ-000000002', 'S1', '腰痛', 2), ('HQ-000000003', 'S2', '胃痛', 1)")
        Exec("INSERT INTO cmp_acupoint (cmpAcup_id, cmpAcupGrp_id, cmpAcup_name) VALUES " &
             "('HQ-000000011', 'HQ-000000001', '頸一'), ('HQ-000000012', 'HQ-000000001', '頸二'), ('HQ-000000013', 'HQ-000000002', '腰一'), ('HQ-000000014', 'HQ-000000003', '胃一')")
        ' Template 11's points are stored with orders 1 and 2, so 中府 (LU1) comes before 尺澤.
        Exec("INSERT INTO cmp_acupoint_detail (cmpAcup_id, cmpAcupDtl_id, cmpAcupDtl_grp_id, cmpAcupDtl_main_id, cmpAcupDtl_grp_tc, cmpAcupDtl_grp_sc, cmpAcupDtl_grp_en, cmpAcupDtl_main_tc, cmpAcupDtl_main_sc, cmpAcupDtl_main_en, cmpAcupDtl_order) VALUES " &
             "('HQ-000000011', 1, 1, 11, '手太陰肺經', '手太阴肺经', 'Lung', '中府', '中府', 'LU1', 1), ('HQ-000000011', 2, 1, 12, '手太陰肺經', '手太阴肺经', 'Lung', '尺澤', '尺泽', 'LU5', 2), " &
             "('HQ-000000012', 1, 2, 21, '足陽明胃經', '足阳明胃经', 'Stomach', '足三里', '足三里', 'ST36', 1), ('HQ-000000013', 1, 1, 13, '', '', '', '太淵', '太渊', 'LU9', 1), ('HQ-000000014', 1, 2, 21, '', '', '', '足三里', '足三里', 'ST36', 1)")
    End Sub

    ''' <summary>
    ''' Each case checks, in one language, the name headers and the detail column named
    ''' cmpAcupDtl_main_ plus the language code. The tc and sc cases both expect 中府 because the
    ''' seeded simplified name is the same.
    ''' </summary>
    <Theory>
    <InlineData("tc", "名稱", "名稱", "穴位", "中府")>
    <InlineData("sc", "名称", "名称", "穴位", "中府")>
    <InlineData("en", "Group Name", "Name", "Acupoint", "LU1")>
    Public Sub Grid_layouts_show_the_loaded_values_under_headers_in_each_language(ByVal psLang As String, ByVal psGrp As String, ByVal psList As String, ByVal psPoint As String, ByVal psValue As String)
        Seed()
        Dim ps As New clsPersonalSetting(psLang, 0)
        Dim grdGrp As DataGridView = NewGrid(), grdList As DataGridView = NewGrid(), grdDtl As DataGridView = NewGrid()
        ' The named columns are added before DataSource is set, so the binding fills them and the
        ' lookups by name below find them.
        ps.AddAcupGrpColumns(grdGrp)
        ps.AddAcuplListColumns(grdList)
        ps.AddAcupDetailColumns(grdDtl)
        grdGrp.DataSource = ps.AcupGroup("S1").DataView
        grdList.DataSource = ps.AcupList("S1").DataView
        ' RefreshAcupDtl loads one template's points. Row 0 is 中府, the point with cmpAcupDtl_order
        ' 1.
        grdDtl.DataSource = ps.RefreshAcupDtl("HQ-000000011").DataView

        Assert.Equal(psGrp, grdGrp.Columns("cmpAcupGrp_name").HeaderText)
        Assert.Equal("頸痛", grdGrp.Rows(0).Cells("cmpAcupGrp_name").Value)
        Assert.Equal(psList, grdList.Columns("cmpAcup_name").HeaderText)
        Assert.Equal("頸一", grdList.Rows(0).Cells("cmpAcup_name").Value)
        Dim colPoint As DataGridViewColumn = grdDtl.Columns("cmpAcupDtl_main_" & psLang)
        Assert.Equal(psPoint, colPoint.HeaderText)
        Assert.True(colPoint.Visible)
        Assert.Equal(psValue, grdDtl.Rows(0).Cells(colPoint.Index).Value)
    End Sub

    <Fact>
    Public Sub Loads_give_that_staffs_templates_the_points_and_the_highest_ids()
        Dim ps As New clsPersonalSetting("tc", 0)
        ' On empty tables the max ids come back as "0".
        Assert.Equal("0", ps.MAXAcupGroup())
        Assert.Equal("0", ps.MAXAcupList())
        Seed()

        Assert.Equal(2, ps.AcupGroup("S1").DataTable.Rows.Count)
        ' S1's templates are 11, 12 and 13, holding 2, 1 and 1 points, which gives the 4 points
        ' checked next.
        Assert.Equal(3, ps.AcupList("S1").DataTable.Rows.Count)
        Assert.Equal(4, ps.AcupDtl("S1").DataTable.Rows.Count)
        Assert.Equal({"11", "12"}, ps.RefreshAcupDtl("HQ-000000011").DataTable.Rows.Cast(Of DataRow).Select(Function(r) r("cmpAcupDtl_main_id").ToString()))
        ' These maxima cover every staff: HQ-000000003 and HQ-000000014 both belong to S2.
        Assert.Equal("HQ-000000003", ps.MAXAcupGroup())
        Assert.Equal("HQ-000000014", ps.MAXAcupList())
    End Sub

    <Fact>
    Public Sub RefreshAcupoint_and_RefreshAcupMain_give_a_meridians_points_by_bucket()
        Dim ps As New clsPersonalSetting("tc", 0)
        Dim any As New DLL_Connection.clsDB
        Assert.Equal(2, ps.RefreshAcupoint(any).DataTable.Select("acupGrp_name_tc IS NOT NULL").Length)
        Dim dv As DataView = ps.RefreshAcupoint(Nothing, any).DataView
        Dim shown = Function(psType As String, psLabel As String)
                        ' The text from RefreshAcupMain is applied as the view's RowFilter for
                        ' meridian "1". The label's Name picks the bucket and psType the column
                        ' the filter tests.
                        dv.RowFilter = ps.RefreshAcupMain("1", psType, New Label With {.Name = psLabel})
                        Return dv.Cast(Of DataRowView).Select(Function(r) CInt(r("acupMain_id"))).ToArray()
                    End Function

        Assert.Equal({11, 12, 13}, shown("acupMain_pinyin", "lblAllAcup"))
        Assert.Equal({12}, shown("acupMain_pinyin", "lblAAcup"))
        Assert.Equal({13}, shown("acupMain_pinyin", "lblGAcup"))
        Assert.Equal({11}, shown("acupMain_pinyin", "lblMoreAcup"))
        Assert.Equal({11, 12, 13}, shown("acupMain_stk_no", "lblBAcup"))
        ' No point of meridian 1 falls in the lblCAcup stroke bucket, while lblBAcup and
        ' lblAllAcup match all three.
        Assert.Empty(shown("acupMain_stk_no", "lblCAcup"))
        Assert.Equal({11, 12, 13}, shown("acupMain_stk_no", "lblAllAcup"))
    End Sub

    <Fact>
    Public Sub bSaveCMPAcupGrp_stores_new_rows_with_linked_ids_and_saves_edits()
        Seed()
        Dim ps As New clsPersonalSetting("tc", 0)
        Dim dbGrp = ps.AcupGroup("S1"), dbList = ps.AcupList("S1"), dbDtl = ps.AcupDtl("S1")
        ' Temporary ids are bare numbers. The new group "1" and the template that points at group
        ' "1" must end up linked after the save.
        AddRow(dbGrp.DataTable, "cmpAcupGrp_id", "1", "staff_id", "S1", "cmpAcupGrp_name", "肩痛")
        FindRow(dbGrp.DataTable, "cmpAcupGrp_id", "HQ-000000001")("cmpAcupGrp_name") = "頸項痛"
        AddRow(dbList.DataTable, "cmpAcup_id", "1", "cmpAcupGrp_id", "1", "cmpAcup_name", "肩一")
        AddRow(dbList.DataTable, "cmpAcup_id", "2", "cmpAcupGrp_id", "HQ-000000002", "cmpAcup_name", "腰二")
        AddRow(dbDtl.DataTable, "cmpAcup_id", "1", "cmpAcupDtl_id", 1, "cmpAcupDtl_main_id", 11)
        AddRow(dbDtl.DataTable, "cmpAcup_id", "1", "cmpAcupDtl_id", 2, "cmpAcupDtl_main_id", 21)
        ' Changes a stored point, so the same save both inserts and updates.
        dbDtl.DataTable.Select("cmpAcup_id = 'HQ-000000012'")(0)("cmpAcupDtl_order") = 5

        Assert.True(ps.bSaveCMPAcupGrp(dbGrp, dbList, dbDtl, "S1", "HQ"))

        ' The new group becomes HQ-000000003 plus 1, i.e. HQ-000000004, and the edited name is
        ' stored. S2's group is unchanged.
        Assert.Equal({"HQ-000000001|頸項痛", "HQ-000000002|腰痛", "HQ-000000003|胃痛", "HQ-000000004|肩痛"},
                     Rows("SELECT cmpAcupGrp_id, cmpAcupGrp_name FROM cmp_acupoint_group ORDER BY 1"))
        ' Templates "1" and "2" become HQ-000000015 and HQ-000000016, counted from the max
        ' HQ-000000014. Template "1" follows its group to HQ-000000004, while template "2" keeps
        ' the stored HQ-000000002.
        Assert.Equal({"HQ-000000015|HQ-000000004|肩一", "HQ-000000016|HQ-000000002|腰二"},
                     Rows("SELECT cmpAcup_id, cmpAcupGrp_id, cmpAcup_name FROM cmp_acupoint WHERE cmpAcup_id > 'HQ-000000014' ORDER BY 1"))
        ' The points of template "1" are stored under HQ-000000015. Their NULL order shows as an
        ' empty field after the last bar.
        Assert.Equal({"HQ-000000012|1|21|5", "HQ-000000015|1|11|", "HQ-000000015|2|21|"},
                     Rows("SELECT cmpAcup_id, cmpAcupDtl_id, cmpAcupDtl_main_id, cmpAcupDtl_order FROM cmp_acupoint_detail WHERE cmpAcup_id IN ('HQ-000000012', 'HQ-000000015') ORDER BY 1, 2"))
    End Sub

    <Fact>
    Public Sub bSaveCMPAcupGrp_deletes_only_what_was_deleted()
        Seed()
        Dim ps As New clsPersonalSetting("tc", 0)
        Dim dbGrp = ps.AcupGroup("S1"), dbList = ps.AcupList("S1"), dbDtl = ps.AcupDtl("S1")
        ' Marks one point, one template and one group as deleted, each at a different level.
        dbDtl.DataTable.Select("cmpAcup_id = 'HQ-000000011' AND cmpAcupDtl_id = 2")(0).Delete()
        FindRow(dbList.DataTable, "cmpAcup_id", "HQ-000000012").Delete()
        FindRow(dbGrp.DataTable, "cmpAcupGrp_id", "HQ-000000002").Delete()

        Assert.True(ps.bSaveCMPAcupGrp(dbGrp, dbList, dbDtl, "S1", "HQ"))

        ' Deleting group HQ-000000002 also removes its template HQ-000000013 and that template's
        ' point, although neither was marked. S2's group, template and point remain.
        Assert.Equal({"HQ-000000001", "HQ-000000003"}, Rows("SELECT cmpAcupGrp_id FROM cmp_acupoint_group ORDER BY 1"))
        Assert.Equal({"HQ-000000011", "HQ-000000014"}, Rows("SELECT cmpAcup_id FROM cmp_acupoint ORDER BY 1"))
        ' Template 11 keeps only point 1, and template 12's point goes with its template.
        Assert.Equal({"HQ-000000011|1", "HQ-000000014|1"}, Rows("SELECT cmpAcup_id, cmpAcupDtl_id FROM cmp_acupoint_detail ORDER BY 1, 2"))
    End Sub

End Class
