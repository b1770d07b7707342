Imports MySqlConnector

''' <summary>
''' Builds every statement of the personal settings as a command whose values are parameters.
''' Column and table names handed in by callers are identifiers and are quoted as such.
''' </summary>
Public Class clsSQL

    ''' <summary>
    ''' Each list gives a table's columns in the order the save helpers use. The first piKeys
    ''' entries form the key that the update and delete build their WHERE from. Every entry becomes
    ''' a parameter named "@" plus the column, so a row handed to a save needs a column of each
    ''' name.
    ''' </summary>
    Const FORMULA_GRP_COLUMNS As String = "cmpFormulaGrp_id,staff_id,cmpFormulaGrp_name,cmpFormulaGrp_order"
    Const FORMULA_COLUMNS As String = "cmpFormula_id,cmpFormulaGrp_id,cmpFormula_name,cmpFormula_stk_no,cmpFormula_pinyin,cmpFormula_remark,cmpFormula_order"
    ''' <summary>
    ''' Herb lines are saved with a key count of 2, so cmpFormula_id and herb_id together are the
    ''' key. An update therefore writes cmpFormulaDtl_name_tc onward and leaves the herb itself as
    ''' it is.
    ''' </summary>
    Const FORMULA_DTL_COLUMNS As String = "cmpFormula_id,herb_id,cmpFormulaDtl_name_tc,cmpFormulaDtl_name_sc,cmpFormulaDtl_name_en_lt,cmpFormulaDtl_name_en_py,cmpFormulaDtl_brand_tc,cmpFormulaDtl_brand_sc,cmpFormulaDtl_brand_en,cmpFormulaDtl_combo,cmpFormulaDtl_combo_txt,cmpFormulaDtl_qty,cmpFormulaDtl_unit_tc,cmpFormulaDtl_unit_sc,cmpFormulaDtl_unit_en,cmpFormulaDtl_ratio,cmpFormulaDtl_remark,cmpFormulaDtl_weight,cmpFormulaDtl_disp_cost,cmpFormulaDtl_exp_day_cost,cmpFormulaDtl_order,cmpFormulaDtl_dispense"
    Const ACUP_GRP_COLUMNS As String = "cmpAcupGrp_id,staff_id,cmpAcupGrp_name,cmpAcupGrp_order"
    Const ACUP_COLUMNS As String = "cmpAcup_id,cmpAcupGrp_id,cmpAcup_name,cmpAcup_stk_no,cmpAcup_pinyin,cmpAcup_remark,cmpAcup_order"
    Const ACUP_DTL_COLUMNS As String = "cmpAcup_id,cmpAcupDtl_id,cmpAcupDtl_grp_id,cmpAcupDtl_main_id,cmpAcupDtl_grp_tc,cmpAcupDtl_grp_sc,cmpAcupDtl_grp_en,cmpAcupDtl_main_tc,cmpAcupDtl_main_sc,cmpAcupDtl_main_en,cmpAcupDtl_order"
    ''' <summary>
    ''' Updates key on staff_id alone, so location_id and the three setting_item columns are what an
    ''' update writes.
    ''' </summary>
    Const SETTING_COLUMNS As String = "staff_id,location_id,setting_item_order,setting_item_sequence,setting_item_eng_name"

#Region "Common phrases"
    Public Function fetchCMPWordGroup(ByVal psStaffID As String) As MySqlCommand
        ' DISTINCT gives each phrase type once, however many phrases of that type the staff has.
        Return Command("SELECT DISTINCT cmpWord_type FROM cmp_word_frequency WHERE staff_id = @staff", "@staff", psStaffID)
    End Function

    Public Function fetchCMPWordContent(ByVal psStaffID As String) As MySqlCommand
        Return Command("SELECT cmpWord_id, staff_id, cmpWord_type, cmpWord_content FROM cmp_word_frequency WHERE staff_id = @staff ORDER BY cmpWord_id", "@staff", psStaffID)
    End Function

    ''' <summary>
    ''' cmpWord_id is left to AUTO_INCREMENT.
    ''' </summary>
    Public Function insertCMPWordContent(ByVal pRow As DataRow, ByVal psStaffID As String) As MySqlCommand
        Return Command("INSERT INTO cmp_word_frequency (staff_id, cmpWord_type, cmpWord_content) VALUES (@staff, @type, @content)", "@staff", psStaffID, "@type", pRow("cmpWord_type"), "@content", pRow("cmpWord_content"))
    End Function

    Public Function updateCMPWordContent(ByVal pRow As DataRow, ByVal psStaffID As String) As MySqlCommand
        ' Testing staff_id as well as the id means an id that belongs to another staff matches no
        ' row, and nothing changes.
        Return Command("UPDATE cmp_word_frequency SET cmpWord_type = @type, cmpWord_content = @content WHERE cmpWord_id = @id AND staff_id = @staff", "@type", pRow("cmpWord_type"), "@content", pRow("cmpWord_content"), "@id", pRow("cmpWord_id"), "@staff", psStaffID)
    End Function

    Public Function deleteCMPWordContent(ByVal psID As String) As MySqlCommand
        ' Unlike the update, only the id is tested here.
        Return Command("DELETE FROM cmp_word_frequency WHERE cmpWord_id = @id", "@id", psID)
    End Function
#End Region

#Region "Formula templates"
    Public Function CMPPresFormulaGroup(ByVal psStaffID As String) As MySqlCommand
        ' Groups with the same cmpFormulaGrp_order fall back to id order, so the listing is
        ' repeatable.
        Return Command("SELECT * FROM cmp_Formula_group WHERE staff_id = @staff ORDER BY cmpFormulaGrp_order, cmpFormulaGrp_id", "@staff", psStaffID)
    End Function

    Public Function CMPPresFormulaList(ByVal psStaffID As String) As MySqlCommand
        ' Formulas hold no staff_id of their own. The join to their group limits them to
        ' psStaffID's groups.
        Return Command("SELECT f.* FROM cmp_Formula f JOIN cmp_Formula_group g ON g.cmpFormulaGrp_id = f.cmpFormulaGrp_id WHERE g.staff_id = @staff ORDER BY f.cmpFormula_order, f.cmpFormula_id", "@staff", psStaffID)
    End Function

    Public Function CMPPresFormulaDtl(ByVal psStaffID As String) As MySqlCommand
        ' Herb lines are two joins away from the staff. They are sorted by formula first, so each
        ' formula's herbs come together.
        Return Command("SELECT d.* FROM cmp_Formula_detail d JOIN cmp_Formula f ON f.cmpFormula_id = d.cmpFormula_id JOIN cmp_Formula_group g ON g.cmpFormulaGrp_id = f.cmpFormulaGrp_id WHERE g.staff_id = @staff ORDER BY d.cmpFormula_id, d.cmpFormulaDtl_order, d.herb_id", "@staff", psStaffID)
    End Function

    ''' <summary>
    ''' The herbs of one formula with their current stock.
    ''' </summary>
    Public Function GetPresDetail(ByVal psFormulaID As String) As MySqlCommand
        ' The LEFT JOIN keeps a herb that has no current_stock row; its currentStk_herb_stk comes
        ' back NULL.
        Return Command("SELECT d.*, s.currentStk_herb_stk FROM cmp_Formula_detail d LEFT JOIN current_stock s ON s.herb_id = d.herb_id WHERE d.cmpFormula_id = @id ORDER BY d.cmpFormulaDtl_order, d.herb_id", "@id", psFormulaID)
    End Function

    Public Function CMPMAXPresFormulaGroup() As MySqlCommand
        ' There is no staff filter, so the max covers every staff's groups, and an id built from
        ' it is above every stored one. Ids are text. The nine-digit zero padding that sStoredID
        ' writes keeps text order equal to number order within one prefix, e.g. "HQ-000000010"
        ' sorts after "HQ-000000009".
        Return Command("SELECT MAX(cmpFormulaGrp_id) AS max_cmpFormulaGrp_id FROM cmp_Formula_group")
    End Function

    Public Function CMPMAXPresFormulaList() As MySqlCommand
        Return Command("SELECT MAX(cmpFormula_id) AS max_cmpFormula_id FROM cmp_Formula")
    End Function

    ''' <summary>
    ''' piMode 0 inserts, 1 updates, 2 deletes pRow's group, or the group psKey when pRow is Nothing.
    ''' </summary>
    Public Function SaveCMPFormulaGrp(ByVal piMode As Integer, ByVal psLocationID As String, ByVal psGroupMaxID As String, ByVal pRow As DataRow, ByVal psKey As String) As MySqlCommand
        ' At group level the key column cmpFormulaGrp_id is also the parent column, so a delete
        ' without a row removes the group whose id is psKey. On insert, the group's temporary id
        ' becomes a stored id built from psGroupMaxID.
        Return SaveCommand(piMode, "cmp_Formula_group", FORMULA_GRP_COLUMNS, 1, "cmpFormulaGrp_id", pRow, psKey, {"cmpFormulaGrp_id"}, {psGroupMaxID})
    End Function

    ''' <summary>
    ''' piMode 2 deletes pRow's formula, or every formula of the group psKey when pRow is Nothing.
    ''' </summary>
    Public Function SaveCMPFormulaMain(ByVal piMode As Integer, ByVal psLocationID As String, ByVal psGroupMaxID As String, ByVal psListMaxID As String, ByVal pRow As DataRow, ByVal psKey As String) As MySqlCommand
        ' On insert, both the formula's own id and its group id go through sStoredID, the group id
        ' from the same psGroupMaxID the group save uses. With a group max of "HQ-000000003", a
        ' group "1" and a formula whose group is "1" both become "HQ-000000004". A stored group id
        ' such as "HQ-000000002" is kept.
        Return SaveCommand(piMode, "cmp_Formula", FORMULA_COLUMNS, 1, "cmpFormulaGrp_id", pRow, psKey, {"cmpFormula_id", "cmpFormulaGrp_id"}, {psListMaxID, psGroupMaxID})
    End Function

    ''' <summary>
    ''' piMode 2 deletes pRow's herb, or every herb of the formula psKey when pRow is Nothing.
    ''' </summary>
    Public Function SaveCMPFormulaDetail(ByVal piMode As Integer, ByVal psLocationID As String, ByVal psListMaxID As String, ByVal pRow As DataRow, ByVal psKey As String) As MySqlCommand
        ' On insert, cmpFormula_id is mapped from psListMaxID in the same way as the formula's own
        ' id, so the herb lines of a new formula land under that formula's stored id.
        Return SaveCommand(piMode, "cmp_Formula_detail", FORMULA_DTL_COLUMNS, 2, "cmpFormula_id", pRow, psKey, {"cmpFormula_id"}, {psListMaxID})
    End Function
#End Region

#Region "Acupuncture templates"
    Public Function AcupGroup(ByVal psStaffID As String) As MySqlCommand
        Return Command("SELECT * FROM cmp_acupoint_group WHERE staff_id = @staff ORDER BY cmpAcupGrp_order, cmpAcupGrp_id", "@staff", psStaffID)
    End Function

    Public Function AcupList(ByVal psStaffID As String) As MySqlCommand
        Return Command("SELECT a.* FROM cmp_acupoint a JOIN cmp_acupoint_group g ON g.cmpAcupGrp_id = a.cmpAcupGrp_id WHERE g.staff_id = @staff ORDER BY a.cmpAcup_order, a.cmpAcup_id", "@staff", psStaffID)
    End Function

    Public Function AcupDtl(ByVal psStaffID As String) As MySqlCommand
        ' Points are grouped by template and, within one, follow cmpAcupDtl_order.
        Return Command("SELECT d.* FROM cmp_acupoint_detail d JOIN cmp_acupoint a ON a.cmpAcup_id = d.cmpAcup_id JOIN cmp_acupoint_group g ON g.cmpAcupGrp_id = a.cmpAcupGrp_id WHERE g.staff_id = @staff ORDER BY d.cmpAcup_id, d.cmpAcupDtl_order", "@staff", psStaffID)
    End Function

    Public Function GetAcupDetail(ByVal psAcupID As String) As MySqlCommand
        Return Command("SELECT * FROM cmp_acupoint_detail WHERE cmpAcup_id = @id ORDER BY cmpAcupDtl_order", "@id", psAcupID)
    End Function

    Public Function MAXAcupGroup() As MySqlCommand
        ' As with the formula max ids, this covers every staff.
        Return Command("SELECT MAX(cmpAcupGrp_id) AS max_cmpAcupGrp_id FROM cmp_acupoint_group")
    End Function

    Public Function MAXAcupList() As MySqlCommand
        Return Command("SELECT MAX(cmpAcup_id) AS max_cmpAcup_id FROM cmp_acupoint")
    End Function

    ''' <summary>
    ''' The meridians.
    ''' </summary>
    Public Function GetAcupGroup() As MySqlCommand
        Return Command("SELECT acupGrp_id, acupGrp_name_tc, acupGrp_name_sc, acupGrp_name_en FROM acup_group ORDER BY acupGrp_id")
    End Function

    ''' <summary>
    ''' The acupoints, each with its meridian, pinyin initials and stroke count.
    ''' </summary>
    Public Function GetAcupMain() As MySqlCommand
        Return Command("SELECT acupMain_id, acupGrp_id, acupMain_name_tc, acupMain_name_sc, acupMain_name_en, acupMain_pinyin, acupMain_stk_no FROM acup_main ORDER BY acupGrp_id, acupMain_id")
    End Function

    Public Function SaveCMPAcupGrp(ByVal piMode As Integer, ByVal psLocationID As String, ByVal psGroupMaxID As String, ByVal pRow As DataRow, ByVal psKey As String) As MySqlCommand
        Return SaveCommand(piMode, "cmp_acupoint_group", ACUP_GRP_COLUMNS, 1, "cmpAcupGrp_id", pRow, psKey, {"cmpAcupGrp_id"}, {psGroupMaxID})
    End Function

    Public Function SaveCMPAcupMain(ByVal piMode As Integer, ByVal psLocationID As String, ByVal psGroupMaxID As String, ByVal psListMaxID As String, ByVal pRow As DataRow, ByVal psKey As String) As MySqlCommand
        ' Mirrors the formula level: template ids map from psListMaxID and group ids from
        ' psGroupMaxID, so a new template follows its new group.
        Return SaveCommand(piMode, "cmp_acupoint", ACUP_COLUMNS, 1, "cmpAcupGrp_id", pRow, psKey, {"cmpAcup_id", "cmpAcupGrp_id"}, {psListMaxID, psGroupMaxID})
    End Function

    Public Function SaveCMPAcupDetail(ByVal piMode As Integer, ByVal psLocationID As String, ByVal psListMaxID As String, ByVal pRow As DataRow, ByVal psKey As String) As MySqlCommand
        ' The key is cmpAcup_id and cmpAcupDtl_id. A delete without a row removes every point of
        ' template psKey.
        Return SaveCommand(piMode, "cmp_acupoint_detail", ACUP_DTL_COLUMNS, 2, "cmpAcup_id", pRow, psKey, {"cmpAcup_id"}, {psListMaxID})
    End Function
#End Region

#Region "Look-ups"
    Public Function GetItemBrand() As MySqlCommand
        Return Command("SELECT herb_brand, herb_brand_sc, herb_brand_en FROM herb_brand ORDER BY herb_brand_id")
    End Function

    ''' <summary>
    ''' The brands marked as default for the consultation.
    ''' </summary>
    Public Function frmConcultation_GetItemBrand() As MySqlCommand
        Return Command("SELECT herb_brand, herb_brand_sc, herb_brand_en FROM herb_brand WHERE herb_brand_default = 1 ORDER BY herb_brand_id")
    End Function

    Public Function GetItemUnit() As MySqlCommand
        Return Command("SELECT DISTINCT herb_pres_unit FROM herb ORDER BY herb_pres_unit")
    End Function

    Public Function PresPreparation() As MySqlCommand
        Return Command("SELECT presMethod_id, presMethod_order, presMethod_name_tc, presMethod_name_sc, presMethod_name_en FROM pres_method ORDER BY presMethod_order")
    End Function

    ''' <summary>
    ''' The items to pick from. piOrder 0 sorts by id, 1 by Chinese name and 2 by English name;
    ''' piSequence 0 is ascending and any other value descending. psItemEngName "lt" gives the
    ''' Latin English name as herb_eng_name, any other value the pinyin one. psStaffID is not read.
    ''' </summary>
    Public Function RefreshItemDetail(ByVal piOrder As Integer, ByVal piSequence As Integer, ByVal psStaffID As String, ByVal psItemEngName As String) As MySqlCommand
        ' Only three column names can reach the ORDER BY, chosen by number, so no caller text
        ' enters the SQL there. Any piOrder other than 1 or 2 sorts by herb_id.
        Dim sOrder As String = If(piOrder = 1, "herb_chi_name", If(piOrder = 2, "herb_eng_name", "herb_id"))
        ' herb_eng_name is the alias of the CASE, so with piOrder 2 the sort follows whichever
        ' English name @eng chose. The inner join to herb_brand leaves out herbs whose brand id
        ' matches no brand. The left join to current_stock keeps herbs that have no stock row.
        Return Command("SELECT h.herb_id, h.herb_chi_name, h.herb_chi_name_sc, h.herb_eng_name_lt, h.herb_eng_name_py, " &
                       "CASE WHEN @eng = 'lt' THEN h.herb_eng_name_lt ELSE h.herb_eng_name_py END AS herb_eng_name, " &
                       "b.herb_brand AS herb_brand_long, b.herb_brand_sc, b.herb_brand_en, h.herb_type, h.herb_pres_unit, s.currentStk_herb_stk " &
                       "FROM herb h JOIN herb_brand b ON b.herb_brand_id = h.herb_brand_id LEFT JOIN current_stock s ON s.herb_id = h.herb_id " &
                       "ORDER BY " & sOrder & If(piSequence = 0, " ASC", " DESC"), "@eng", psItemEngName)
    End Function

    ''' <summary>
    ''' The label of a brand, given in any language, in psLang (tc for any other value).
    ''' </summary>
    Public Function FetchBrandByLang(ByVal psBrand As String, ByVal psLang As String) As MySqlCommand
        ' psBrand may be any of the three labels. For example, the simplified label with psLang
        ' "en" returns the English label. A brand that matches none of the three gives no row.
        Return Command("SELECT CASE @lang WHEN 'sc' THEN herb_brand_sc WHEN 'en' THEN herb_brand_en ELSE herb_brand END AS herb_brand FROM herb_brand WHERE @brand IN (herb_brand, herb_brand_sc, herb_brand_en)", "@lang", psLang, "@brand", psBrand)
    End Function

    Public Function GetDictSet() As MySqlCommand
        Return Command("SELECT dictSet_id, dictSet_type, dictSet_name FROM dict_set ORDER BY dictSet_id")
    End Function

    Public Function GetFunctionInfo() As MySqlCommand
        Return Command("SELECT function_id, function_name FROM function_info ORDER BY function_id")
    End Function

    Public Function fetchMaxFreqID(ByVal psColName As String, ByVal psTblName As String) As MySqlCommand
        ' Both names are built into the text rather than bound, since a parameter cannot stand for
        ' a column or table name. That is why they go through Identifier.
        Return Command("SELECT MAX(" & Identifier(psColName) & ") AS max_id FROM " & Identifier(psTblName))
    End Function
#End Region

#Region "Personal setting"
    Public Function PersonalSetting(ByVal psStaffID As String) As MySqlCommand
        Return Command("SELECT " & SETTING_COLUMNS & " FROM personal_setting WHERE staff_id = @staff", "@staff", psStaffID)
    End Function

    Public Function SaveCMPPersonalSetting(ByVal psLocationID As String, ByVal pRow As DataRow, ByVal pRowState As DataRowState) As MySqlCommand
        ' Every row state other than Added, Modified included, builds an update keyed on staff_id.
        Dim cmd As MySqlCommand = If(pRowState = DataRowState.Added, InsertCommand("personal_setting", SETTING_COLUMNS, pRow), UpdateCommand("personal_setting", SETTING_COLUMNS, 1, pRow))
        ' location_id is in SETTING_COLUMNS, so both statements already bind it. psLocationID then
        ' replaces the row's own value for the insert and the update alike.
        cmd.Parameters("@location_id").Value = psLocationID
        Return cmd
    End Function
#End Region

#Region "Helpers"
    Private Function Command(ByVal psSQL As String, ParamArray pValues() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(psSQL)
        ' Values come in name and value pairs: pValues(0) is a name and pValues(1) its value, and
        ' so on. Stepping by 2 up to Length - 2 leaves a trailing name with no value unused. No
        ' values gives no parameters.
        For i As Integer = 0 To pValues.Length - 2 Step 2
            ' A Nothing value is bound as DBNull, so it is written as SQL NULL.
            cmd.Parameters.AddWithValue(pValues(i), If(pValues(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    Private Function Identifier(ByVal psName As String) As String
        ' Wraps a name in backticks and doubles any backtick inside it, e.g. a`b becomes `a``b`,
        ' so the name cannot end the quoting early.
        Return "`" & psName.Replace("`", "``") & "`"
    End Function

    ''' <summary>
    ''' A value holding "-" is a stored id and is kept. A bare number n is a new row's temporary id
    ''' and becomes psMaxID plus n: ("HQ-000000042", "2") gives "HQ-000000044".
    ''' </summary>
    Private Function sStoredID(ByVal pValue As Object, ByVal psMaxID As String) As String
        Dim sValue As String = pValue.ToString()
        If sValue.Contains("-") Then Return sValue
        ' When psMaxID has no "-", iCut is -1 and the prefix is empty. A max of "0" and temporary
        ' id "1" then give "000000001".
        Dim iCut As Integer = psMaxID.LastIndexOf("-")
        ' The sum is padded to at least nine digits. A larger sum is written in full.
        Return psMaxID.Substring(0, iCut + 1) & (CLng(psMaxID.Substring(iCut + 1)) + CLng(sValue)).ToString("000000000")
    End Function

    ''' <summary>
    ''' Builds the insert (piMode 0), update (1) or delete (2) of one template level. psColumns
    ''' starts with its piKeys key columns. On insert each of psIDColumns gets its stored id from
    ''' the matching max id in psMaxIDs. A delete with no row removes the rows whose psParent is
    ''' psKey.
    ''' </summary>
    Private Function SaveCommand(ByVal piMode As Integer, ByVal psTable As String, ByVal psColumns As String, ByVal piKeys As Integer, ByVal psParent As String, ByVal pRow As DataRow, ByVal psKey As String, ByVal psIDColumns() As String, ByVal psMaxIDs() As String) As MySqlCommand
        Select Case piMode
            Case 0
                ' All columns are first bound from pRow, and then the id parameters are
                ' overwritten. The row itself keeps its temporary ids.
                Dim cmd As MySqlCommand = InsertCommand(psTable, psColumns, pRow)
                For i As Integer = 0 To psIDColumns.Length - 1
                    ' Only the columns in psIDColumns are mapped. Any other id column is inserted
                    ' exactly as the row holds it.
                    cmd.Parameters("@" & psIDColumns(i)).Value = sStoredID(pRow(psIDColumns(i)), psMaxIDs(i))
                Next
                Return cmd
            Case 1
                Return UpdateCommand(psTable, psColumns, piKeys, pRow)
            Case Else
                ' psKey is bound as a parameter. psTable and psParent come only from the constants
                ' passed by this class's own methods.
                If pRow Is Nothing Then Return Command("DELETE FROM " & psTable & " WHERE " & psParent & " = @key", "@key", psKey)
                Return DeleteCommand(psTable, psColumns, piKeys, pRow)
        End Select
    End Function

    ''' <summary>
    ''' Inserts psColumns from pRow, create_by from pRow where it has one, and create_dt as now.
    ''' </summary>
    Private Function InsertCommand(ByVal psTable As String, ByVal psColumns As String, ByVal pRow As DataRow) As MySqlCommand
        Dim lstColumns As New List(Of String)(psColumns.Split(","c))
        ' create_by is added only when the row's table has that column. create_dt is then filled
        ' by the server's NOW() and takes no parameter.
        Dim bStamp As Boolean = pRow.Table.Columns.Contains("create_by")
        If bStamp Then lstColumns.Add("create_by")
        Dim cmd As MySqlCommand = Command("INSERT INTO " & psTable & " (" & String.Join(", ", lstColumns) & If(bStamp, ", create_dt", "") &
                                          ") VALUES (@" & String.Join(", @", lstColumns) & If(bStamp, ", NOW()", "") & ")")
        For Each sColumn As String In lstColumns
            ' Each column in lstColumns must exist in pRow's table, because the DataRow indexer
            ' throws for an unknown name.
            cmd.Parameters.AddWithValue("@" & sColumn, pRow(sColumn))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Updates the columns of psColumns after the first piKeys, which form the key, and the
    ''' update stamp where pRow has one.
    ''' </summary>
    Private Function UpdateCommand(ByVal psTable As String, ByVal psColumns As String, ByVal piKeys As Integer, ByVal pRow As DataRow) As MySqlCommand
        Dim sColumns() As String = psColumns.Split(","c)
        Dim lstSet As New List(Of String)
        Dim lstWhere As New List(Of String)
        Dim cmd As New MySqlCommand
        For i As Integer = 0 To sColumns.Length - 1
            ' Key columns go to WHERE and the rest to SET, but all of them are bound from pRow.
            ' ACUP_GRP_COLUMNS with piKeys 1 gives "SET staff_id = @staff_id, cmpAcupGrp_name =
            ' @cmpAcupGrp_name, cmpAcupGrp_order = @cmpAcupGrp_order WHERE cmpAcupGrp_id =
            ' @cmpAcupGrp_id".
            If i < piKeys Then lstWhere.Add(sColumns(i) & " = @" & sColumns(i)) Else lstSet.Add(sColumns(i) & " = @" & sColumns(i))
            cmd.Parameters.AddWithValue("@" & sColumns(i), pRow(sColumns(i)))
        Next
        ' The stamp pair is written only when the row's table has update_by. update_dt is taken
        ' from the server clock.
        If pRow.Table.Columns.Contains("update_by") Then
            lstSet.Add("update_by = @update_by, update_dt = NOW()")
            cmd.Parameters.AddWithValue("@update_by", pRow("update_by"))
        End If
        cmd.CommandText = "UPDATE " & psTable & " SET " & String.Join(", ", lstSet) & " WHERE " & String.Join(" AND ", lstWhere)
        Return cmd
    End Function

    ''' <summary>
    ''' Deletes pRow by the first piKeys columns of psColumns, its key.
    ''' </summary>
    Private Function DeleteCommand(ByVal psTable As String, ByVal psColumns As String, ByVal piKeys As Integer, ByVal pRow As DataRow) As MySqlCommand
        Dim lstWhere As New List(Of String)
        Dim cmd As New MySqlCommand
        ' Only the key columns are read from the row; for acupoint points these are cmpAcup_id and
        ' cmpAcupDtl_id.
        For Each sKey As String In psColumns.Split(","c).Take(piKeys)
            lstWhere.Add(sKey & " = @" & sKey)
            cmd.Parameters.AddWithValue("@" & sKey, pRow(sKey))
        Next
        cmd.CommandText = "DELETE FROM " & psTable & " WHERE " & String.Join(" AND ", lstWhere)
        Return cmd
    End Function
#End Region

End Class
