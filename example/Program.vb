Imports System.Windows.Forms
Imports DLL_Personal_Setting

' Plays the front end's part for one staff id: saves two phrases and a formula template, reads
' them back from the database and prints them with a formula name's stroke count and initials.
Module Program

    Sub Main(ByVal args() As String)
        Dim sStaff As String = args(0)

        Dim words As New clsCMPWord("tc", 0)
        ' The front end's grids: phrases are added through the class, not typed into the grid.
        Dim grdGroup As New DataGridView With {.AllowUserToAddRows = False, .BindingContext = New BindingContext}
        Dim grdWord As New DataGridView With {.AllowUserToAddRows = False, .BindingContext = New BindingContext}
        words.fetchCMPWordGrp(grdGroup, sStaff)
        words.fetchCMPWordContent(grdWord, sStaff)
        ' A second run for the same staff would add duplicates, which the class refuses with a message.
        If grdWord.Rows.Count = 0 Then
            words.modifyCMPWordContent(0, "病名", "感冒", sStaff, grdWord.DataSource, "ADD")
            words.modifyCMPWordContent(0, "證型", "風寒", sStaff, grdWord.DataSource, "ADD")
        End If
        words.saveCMPWord(sStaff)
        words.reloadCMPWord()
        For Each row As DataGridViewRow In grdWord.Rows
            Console.WriteLine("Phrase: " & row.Cells("cmpWord_type").Value & " " & row.Cells("cmpWord_content").Value)
        Next

        Dim setting As New clsPersonalSetting("tc", 0)
        Dim dbGrp = setting.CMPPresFormulaGroup(sStaff)
        Dim dbList = setting.CMPPresFormulaList(sStaff)
        Dim dbDtl = setting.CMPPresFormulaDtl(sStaff)
        dbGrp.DataTable.Rows.Add("1", sStaff, "感冒方", 1)
        Dim rowList = dbList.DataTable.NewRow()
        rowList("cmpFormula_id") = "1" : rowList("cmpFormulaGrp_id") = "1" : rowList("cmpFormula_name") = "桂枝湯"
        rowList("cmpFormula_stk_no") = setting.iItemStroke("桂枝湯") : rowList("cmpFormula_pinyin") = setting.sItemPinyin("桂枝湯")
        dbList.DataTable.Rows.Add(rowList)
        For Each herb In {New String() {"H001", "桂枝", "9"}, New String() {"H002", "芍藥", "9"}}
            Dim rowDtl = dbDtl.DataTable.NewRow()
            rowDtl("cmpFormula_id") = "1" : rowDtl("herb_id") = herb(0) : rowDtl("cmpFormulaDtl_name_tc") = herb(1) : rowDtl("cmpFormulaDtl_qty") = herb(2)
            dbDtl.DataTable.Rows.Add(rowDtl)
        Next
        setting.bSaveCMPFromula(dbGrp, dbList, dbDtl, sStaff, "HQ")

        dbGrp = setting.CMPPresFormulaGroup(sStaff)
        dbList = setting.CMPPresFormulaList(sStaff)
        dbDtl = setting.CMPPresFormulaDtl(sStaff)
        For Each grp As DataRow In dbGrp.DataTable.Rows
            Console.WriteLine("Group: " & grp("cmpFormulaGrp_id") & " " & grp("cmpFormulaGrp_name"))
            For Each formula In dbList.DataTable.Select("cmpFormulaGrp_id = '" & grp("cmpFormulaGrp_id") & "'")
                Console.WriteLine("  Formula: " & formula("cmpFormula_id") & " " & formula("cmpFormula_name") & " strokes " & formula("cmpFormula_stk_no") & " initials " & formula("cmpFormula_pinyin"))
                For Each herb In dbDtl.DataTable.Select("cmpFormula_id = '" & formula("cmpFormula_id") & "'")
                    Console.WriteLine("    Herb: " & herb("herb_id") & " " & herb("cmpFormulaDtl_name_tc") & " " & herb("cmpFormulaDtl_qty"))
                Next
            Next
        Next
    End Sub

End Module
