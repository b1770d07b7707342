' Sets up localized grid columns for a staff member's personal herbal formula and acupuncture
' screens, and loads, checks and saves their data in three levels: groups, lists and details. The
' Add...Columns methods pass a fixed column list to GV.addColumn, taking the header text and the
' prominent name, brand and unit variant from msLang, which the constructor sets once. Query
' methods store a new clsDB, built from clsSQL text, in the shared db field and return it; the
' max-id readers also go through db. The three save methods walk GetChanges copies in the order
' group, list, detail between tdb.beginTransaction and bCommitTransaction, using ids that
' sFreqMaxID reads before the transaction opens.
Imports System.Windows.Forms
Imports Microsoft.International.Converters.PinYinConverter

''' <summary>
''' One instance serves one language code for its whole life. The column labels, default units and
''' brands, fallback texts and failure messages below are all chosen from msLang at call time. The
''' db field is shared state: most query methods overwrite it with a new object. A clsDB returned to
''' a caller earlier is still that caller's object after the field moves on to a later query,
''' because only the field's reference is replaced.
''' </summary>
Public Class clsPersonalSetting
    Protected EL As New DLL_Error_Log.clsErrorLog
    Protected GV As New DLL_Others.clsOther
    ''' <summary>
    ''' The SQL text for every query and save below comes from this object: each method passes its
    ''' arguments to the clsSQL method with the matching name and hands the result to a
    ''' DLL_Connection.clsDB.
    ''' </summary>
    Dim clsSQL As New DLL_SQL.clsSQL
    ''' <summary>
    ''' Shared between methods. The query methods reassign it and return the new object, and
    ''' CMPMAXPresFormulaGroup, CMPMAXPresFormulaList, MAXAcupGroup, MAXAcupList and sFreqMaxID read
    ''' through db.sExReader. Those readers therefore run on whichever clsDB the last query left
    ''' here, or on the one created with the field if no query has run. RefreshAcupoint returns this
    ''' field unchanged when both of its arguments are Nothing.
    ''' </summary>
    Dim db As New DLL_Connection.clsDB
    Dim bEditMode As Boolean
    ''' <summary>
    ''' Language code: "tc", "sc" and "en" select the label sets below. The constructor overwrites
    ''' the "tc" default, so the instance uses whatever code the caller passed. Other codes reach
    ''' the Case Else fallbacks in the methods that have one, and add nothing in the column methods
    ''' that do not.
    ''' </summary>
    Dim msLang As String = "tc"
    Dim miGuard As String = 0

    ''' <summary>
    ''' The parameter has the same name as the field, so Me. is needed to store it. Without Me. the
    ''' assignment would change only the parameter, and msLang would keep its "tc" default for every
    ''' later call.
    ''' </summary>
    Public Sub New(ByVal msLang As String, piGuard As Integer)
        Me.msLang = msLang
        Me.miGuard = piGuard
    End Sub


    'Column Setting Tab Personal Setting
    Public Sub AddCMPPresFormulaGrpColumns(ByVal pgrdCMPPresFormulaGrp As DataGridView)
        ' Adds eight columns to the formula group grid: id, staff number, name, order and the four
        ' audit columns. Only the name column gets a nonzero fourth argument (150) and True as the
        ' sixth; the other seven get 0 and False. These settings are the same in every branch, so
        ' only the header text varies with msLang.
        Select Case msLang
            Case "tc"
                GV.addColumn(pgrdCMPPresFormulaGrp, "處方組別ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "員工編號", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "名稱", "cmpFormulaGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "次序", "cmpFormulaGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' The four audit columns get an empty header in every branch, and their column
                ' names create_by, create_dt, update_by and update_dt are the same in every
                ' language.
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pgrdCMPPresFormulaGrp, "处方组别ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "员工编号", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "名称", "cmpFormulaGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "次序", "cmpFormulaGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "en"
                GV.addColumn(pgrdCMPPresFormulaGrp, "Formula ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "Staff ID", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "Group Name", "cmpFormulaGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "Order", "cmpFormulaGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            ' Any msLang other than tc, sc or en gets the Traditional Chinese headers here,
            ' exactly as in the tc branch.
            Case Else
                GV.addColumn(pgrdCMPPresFormulaGrp, "處方組別ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "員工編號", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "名稱", "cmpFormulaGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "次序", "cmpFormulaGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)

        End Select
    End Sub

    ''' <summary>
    ''' Adds the eleven columns of the formula list grid in the same pattern as the group grid: only
    ''' the name gets 150 and True. This method has no Case Else, so an msLang other than tc, sc or
    ''' en leaves the grid without these columns. AddCMPPresFormulaGrpColumns, by contrast, falls
    ''' back to the tc set.
    ''' </summary>
    Public Sub AddCMPPresFormulalListColumns(ByVal pgrdCMPPresFormulaList As DataGridView)
        Select Case msLang
            Case "tc"
                ' Each list row carries cmpFormulaGrp_id, the same column name that keys the rows
                ' of the group grid, next to its own cmpFormula_id.
                GV.addColumn(pgrdCMPPresFormulaList, "處方ID", "cmpFormula_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "處方組別ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "名稱", "cmpFormula_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' The stroke-count and pinyin columns get 0 and False like the id columns. Their
                ' values are kept on the row but are not given the size and True setting that only
                ' the name receives.
                GV.addColumn(pgrdCMPPresFormulaList, "筆劃", "cmpFormula_stk_no", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "拼音", "cmpFormula_pinyin", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "備註", "cmpFormula_remark", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "次序", "cmpFormula_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pgrdCMPPresFormulaList, "处方ID", "cmpFormula_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "处方组别ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "名称", "cmpFormula_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "笔划", "cmpFormula_stk_no", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "拼音", "cmpFormula_pinyin", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "备注", "cmpFormula_remark", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "次序", "cmpFormula_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "en"
                GV.addColumn(pgrdCMPPresFormulaList, "Formula ID", "cmpFormula_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "Group ID", "cmpFormulaGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "Name", "cmpFormula_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "Stroke No.", "cmpFormula_stk_no", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "PinYin", "cmpFormula_pinyin", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "Remark", "cmpFormula_remark", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "Order", "cmpFormula_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaList, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Builds the formula detail grid with the same 27 columns in every language branch. In each
    ''' trio of name, brand and unit variants, the language's own variant comes first and gets a
    ''' nonzero fourth argument, True as the sixth and 0 as the eighth. The other variants follow
    ''' with 0, False and 1. psItemEngName is tested only in the en branch. With no Case Else, an
    ''' unknown msLang adds no columns.
    ''' </summary>
    Public Sub AddCMPPresFormulalDtlColumns(ByVal pgrdCMPPresFormulaDtl As DataGridView, ByVal psItemEngName As String, Optional ByVal pstype As String = "0")
        Select Case msLang
            Case "tc"
                GV.addColumn(pgrdCMPPresFormulaDtl, "處方編號", "cmpFormula_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "編號", "herb_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' In tc the _tc name takes 120, True and 0. The sc name and both English forms
                ' follow with 0, False and 1. The sc and en branches mirror this with their own
                ' variant first.
                GV.addColumn(pgrdCMPPresFormulaDtl, "名稱", "cmpFormulaDtl_name_tc", 120, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_en_lt", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_en_py", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "品牌", "cmpFormulaDtl_brand_tc", 90, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_brand_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_brand_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' There are two combo columns: cmpFormulaDtl_combo gets 0 and False, while
                ' cmpFormulaDtl_combo_txt gets 30 and True. Only the text column carries the
                ' sizing and True setting in this language branch.
                GV.addColumn(pgrdCMPPresFormulaDtl, "類1", "cmpFormulaDtl_combo", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "類", "cmpFormulaDtl_combo_txt", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' Quantity and stock are the only columns here given a format string. Quantity
                ' uses "0.0" with right alignment; read as a .NET numeric format, "0.0" always
                ' shows one decimal, so a quantity of 3 would display as 3.0.
                GV.addColumn(pgrdCMPPresFormulaDtl, "用量", "cmpFormulaDtl_qty", 65, 0, True, True, 0, "0.0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_tc", 55, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "倍", "cmpFormulaDtl_ratio", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                ' The remark column is the only prominent column here whose eighth argument is 1
                ' rather than 0. All other columns given True in the sixth slot have 0 there.
                GV.addColumn(pgrdCMPPresFormulaDtl, "煎法", "cmpFormulaDtl_remark", 75, 0, True, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "容量", "cmpFormulaDtl_weight", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "配藥價", "cmpFormulaDtl_disp_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                ' In tc this column and the one before it share the header 配藥價, and in sc they
                ' share 配药价. Only the en branch gives them different texts, so in Chinese the two
                ' can be told apart only by their column names.
                GV.addColumn(pgrdCMPPresFormulaDtl, "配藥價", "cmpFormulaDtl_exp_day_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                ' Read as a .NET custom numeric format, "####0.0\0" shows at least one integer
                ' digit and one decimal, and the backslash makes the final 0 a literal character.
                ' So a stock of 12.34 would show as 12.30 and a stock of 5 as 5.00.
                GV.addColumn(pgrdCMPPresFormulaDtl, "存量", "currentStk_herb_stk", 70, 0, False, True, 0, "####0.0\0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "次序", "cmpFormulaDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "配藥", "cmpFormulaDtl_dispense", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pgrdCMPPresFormulaDtl, "处方编号", "cmpFormula_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "编号", "herb_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "名称", "cmpFormulaDtl_name_sc", 120, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_en_lt", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_en_py", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "品牌", "cmpFormulaDtl_brand_sc", 90, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_brand_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_brand_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "类1", "cmpFormulaDtl_combo", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "类", "cmpFormulaDtl_combo_txt", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "用量", "cmpFormulaDtl_qty", 65, 0, True, True, 0, "0.0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_sc", 55, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "倍", "cmpFormulaDtl_ratio", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "煎法", "cmpFormulaDtl_remark", 75, 0, True, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "容量", "cmpFormulaDtl_weight", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "配药价", "cmpFormulaDtl_disp_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "配药价", "cmpFormulaDtl_exp_day_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "存量", "currentStk_herb_stk", 70, 0, False, True, 0, "####0.0\0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "次序", "cmpFormulaDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "配药", "cmpFormulaDtl_dispense", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            ' In the English branch the item name comes from one of two English forms, chosen by
            ' psItemEngName. Brand, type, quantity and unit get their own sizes (75, 65, 55 and
            ' 45) instead of the 90, 30, 65 and 55 used in tc and sc.
            Case "en"
                GV.addColumn(pgrdCMPPresFormulaDtl, "Formula ID", "cmpFormula_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Item ID", "herb_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' Only the exact string "lt" makes en_lt the visible name. Any other value,
                ' Nothing included, falls to the Else, which makes en_py the prominent name and
                ' adds en_lt with 0, False and 1.
                If psItemEngName = "lt" Then
                    GV.addColumn(pgrdCMPPresFormulaDtl, "Item Name", "cmpFormulaDtl_name_en_lt", 110, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                    GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_en_py", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Else
                    GV.addColumn(pgrdCMPPresFormulaDtl, "Item Name", "cmpFormulaDtl_name_en_py", 110, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                    GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_en_lt", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                End If
                ' Both Chinese names follow the two English forms with 0, False and 1, so the en
                ' grid still holds all four name fields, just as the tc and sc grids do.
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_name_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Brand", "cmpFormulaDtl_brand_en", 75, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_brand_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_brand_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Combo", "cmpFormulaDtl_combo", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Type", "cmpFormulaDtl_combo_txt", 65, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Qty.", "cmpFormulaDtl_qty", 55, 0, True, True, 0, "0.0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_en", 45, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "cmpFormulaDtl_unit_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "R.", "cmpFormulaDtl_ratio", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Remark", "cmpFormulaDtl_remark", 75, 0, True, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Weight", "cmpFormulaDtl_weight", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Disp. Cost", "cmpFormulaDtl_disp_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Disp. Cost Day", "cmpFormulaDtl_exp_day_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Stock", "currentStk_herb_stk", 70, 0, False, True, 0, "####0.0\0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Order", "cmpFormulaDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "Dispensable", "cmpFormulaDtl_dispense", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdCMPPresFormulaDtl, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Builds the same 27 columns in the same order as AddCMPPresFormulalDtlColumns, with three
    ''' differences. Brand, unit and remark get 3 as the fifth argument and a string array as the
    ''' last (psBrand, psUnit and psPresPreparation). Several columns get False as the seventh
    ''' argument. The name takes 160 instead of 120. The arrays have the shape that
    ''' RefreshColumnBrand, RefreshColumnUnit and getPresPreparation return. When the caller omits
    ''' psPresPreparation, it is Nothing.
    ''' </summary>
    Public Sub AddPresDetailColumns(ByVal pdgPress_Detail As DataGridView, ByVal psBrand As String(), ByVal psUnit As String(), ByVal psItemEngName As String, Optional ByVal pstype As String = "0", Optional ByVal psPresPreparation As String() = Nothing)
        Select Case msLang
            Case "tc"
                ' Unlike in the formula detail grid, the two id columns, brand, quantity, unit and
                ' remark get False as the seventh argument here. Every other column keeps True
                ' there, as in AddCMPPresFormulalDtlColumns.
                GV.addColumn(pdgPress_Detail, "處方編號", "cmpFormula_id", 0, 0, False, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "編號", "herb_id", 0, 0, False, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "名稱", "cmpFormulaDtl_name_tc", 160, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_en_lt", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_en_py", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' Brand is one of the three columns that receive 3 and a string array. Which brand
                ' column gets psBrand follows msLang: _tc here, _sc and _en in the other branches.
                ' The two remaining brand variants keep 0 and Nothing.
                GV.addColumn(pdgPress_Detail, "品牌", "cmpFormulaDtl_brand_tc", 90, 3, True, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, psBrand)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_brand_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_brand_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "類1", "cmpFormulaDtl_combo", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "類", "cmpFormulaDtl_combo_txt", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "用量", "cmpFormulaDtl_qty", 65, 0, True, False, 0, "0.0", DataGridViewContentAlignment.MiddleRight, Nothing)
                ' The unit column that receives psUnit also follows msLang (_tc here). It gets 55
                ' and True like the quantity before it, while its two other language variants get
                ' 0, False and 1.
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_tc", 55, 3, True, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, psUnit)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "倍", "cmpFormulaDtl_ratio", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                ' The remark column is the only one given both 1 as the eighth argument and an
                ' array, psPresPreparation. If the caller passed no array, Nothing is handed on in
                ' its place.
                GV.addColumn(pdgPress_Detail, "煎法", "cmpFormulaDtl_remark", 75, 3, True, False, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, psPresPreparation)
                GV.addColumn(pdgPress_Detail, "容量", "cmpFormulaDtl_weight", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "配藥價", "cmpFormulaDtl_disp_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "配藥價", "cmpFormulaDtl_exp_day_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "存量", "currentStk_herb_stk", 70, 0, False, True, 0, "####0.0\0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pdgPress_Detail, "次序", "cmpFormulaDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "配藥", "cmpFormulaDtl_dispense", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pdgPress_Detail, "处方编号", "cmpFormula_id", 0, 0, False, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "编号", "herb_id", 0, 0, False, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "名称", "cmpFormulaDtl_name_sc", 160, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_en_lt", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_en_py", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "品牌", "cmpFormulaDtl_brand_sc", 90, 3, True, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, psBrand)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_brand_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_brand_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "类1", "cmpFormulaDtl_combo", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "类", "cmpFormulaDtl_combo_txt", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "用量", "cmpFormulaDtl_qty", 65, 0, True, False, 0, "0.0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_sc", 55, 3, True, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, psUnit)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "倍", "cmpFormulaDtl_ratio", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "煎法", "cmpFormulaDtl_remark", 75, 3, True, False, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, psPresPreparation)
                GV.addColumn(pdgPress_Detail, "容量", "cmpFormulaDtl_weight", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "配药价", "cmpFormulaDtl_disp_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "配药价", "cmpFormulaDtl_exp_day_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "存量", "currentStk_herb_stk", 70, 0, False, True, 0, "####0.0\0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pdgPress_Detail, "次序", "cmpFormulaDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "配药", "cmpFormulaDtl_dispense", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "en"
                GV.addColumn(pdgPress_Detail, "Formula ID", "cmpFormula_id", 0, 0, False, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "Item ID", "herb_id", 0, 0, False, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' This is the same "lt" test as in AddCMPPresFormulalDtlColumns; here the visible
                ' English name takes 160 instead of 110. Any other value makes en_py the visible
                ' name.
                If psItemEngName = "lt" Then
                    GV.addColumn(pdgPress_Detail, "Item Name", "cmpFormulaDtl_name_en_lt", 160, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                    GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_en_py", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Else
                    GV.addColumn(pdgPress_Detail, "Item Name", "cmpFormulaDtl_name_en_py", 160, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                    GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_en_lt", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                End If

                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_name_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' The English brand column receives psBrand here. The array's contents are
                ' whatever the caller built; this method does not check that they are English
                ' texts.
                GV.addColumn(pdgPress_Detail, "Brand", "cmpFormulaDtl_brand_en", 90, 3, True, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, psBrand)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_brand_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_brand_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "Combo", "cmpFormulaDtl_combo", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "Type", "cmpFormulaDtl_combo_txt", 55, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "Qty.", "cmpFormulaDtl_qty", 50, 0, True, False, 0, "0.0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_en", 55, 3, True, False, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, psUnit)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "cmpFormulaDtl_unit_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "R.", "cmpFormulaDtl_ratio", 30, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "Remark", "cmpFormulaDtl_remark", 75, 3, True, False, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, psPresPreparation)
                GV.addColumn(pdgPress_Detail, "Weight", "cmpFormulaDtl_weight", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "Disp. Cost", "cmpFormulaDtl_disp_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "Disp. Cost Day", "cmpFormulaDtl_exp_day_cost", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleCenter, Nothing)
                GV.addColumn(pdgPress_Detail, "Stock", "currentStk_herb_stk", 70, 0, False, True, 0, "####0.0\0", DataGridViewContentAlignment.MiddleRight, Nothing)
                GV.addColumn(pdgPress_Detail, "Order", "cmpFormulaDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "Dispensable", "cmpFormulaDtl_dispense", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgPress_Detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
        End Select
    End Sub

    'Column Setting Tab Acup 
    Public Sub AddAcupGrpColumns(ByVal pgrdAcupGrp As DataGridView)
        ' Adds the acupuncture group grid: eight columns in the same layout as the formula group
        ' grid, built on cmpAcupGrp_ fields, with the name as the only column given 150 and True.
        ' The tc and sc headers of the id column reuse the formula group's header texts. There is
        ' no Case Else, so an unknown msLang adds no columns.
        Select Case msLang
            Case "tc"
                GV.addColumn(pgrdAcupGrp, "處方組別ID", "cmpAcupGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "員工編號", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "名稱", "cmpAcupGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "次序", "cmpAcupGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pgrdAcupGrp, "处方组别ID", "cmpAcupGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "员工编号", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "名称", "cmpAcupGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "次序", "cmpAcupGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "en"
                GV.addColumn(pgrdAcupGrp, "Acup. Grp. ID", "cmpAcupGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "Staff ID", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "Group Name", "cmpAcupGrp_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "Order", "cmpAcupGrp_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupGrp, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Adds the acupuncture list grid: the same eleven-column layout as the formula list, keyed by
    ''' cmpAcup_id and cmpAcupGrp_id, with stroke-count and pinyin columns next to the name. Having
    ''' no Case Else, it adds columns only for tc, sc and en.
    ''' </summary>
    Public Sub AddAcuplListColumns(ByVal pgrdAcupList As DataGridView)
        Select Case msLang
            Case "tc"
                GV.addColumn(pgrdAcupList, "處方ID", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "處方組別ID", "cmpAcupGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "名稱", "cmpAcup_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "筆劃", "cmpAcup_stk_no", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "拼音", "cmpAcup_pinyin", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "備註", "cmpAcup_remark", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "次序", "cmpAcup_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pgrdAcupList, "处方ID", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "处方组别ID", "cmpAcupGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "名称", "cmpAcup_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "笔划", "cmpAcup_stk_no", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "拼音", "cmpAcup_pinyin", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "备注", "cmpAcup_remark", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "次序", "cmpAcup_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "en"
                GV.addColumn(pgrdAcupList, "Acup ID", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "Acup. Grp. ID", "cmpAcupGrp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "Name", "cmpAcup_name", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "Stroke", "cmpAcup_stk_no", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "PinYin", "cmpAcup_pinyin", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "Remark", "cmpAcup_remark", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "Order", "cmpAcup_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pgrdAcupList, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Adds the acupuncture detail grid: fifteen columns. There are four ids, then the meridian
    ''' group and the point, each as a trio of tc, sc and en names, then the order and the audit
    ''' fields. The language's own trio member comes first with 150 and True; the other two follow
    ''' with 0, False and 1. Unlike the acupuncture group and list grids, this method has a Case
    ''' Else that repeats the tc set.
    ''' </summary>
    Public Sub AddAcupDetailColumns(ByVal pdgAcup_detail As DataGridView)
        Select Case msLang
            Case "tc"
                GV.addColumn(pdgAcup_detail, "針灸編號", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                ' Each detail row carries its own cmpAcupDtl_id together with cmpAcupDtl_grp_id
                ' and cmpAcupDtl_main_id. Both the meridian group and the point are therefore
                ' identified by id as well as by their per-language names.
                GV.addColumn(pdgAcup_detail, "針灸內容編號", "cmpAcupDtl_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "經絡ID", "cmpAcupDtl_grp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "穴位ID", "cmpAcupDtl_main_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "經絡", "cmpAcupDtl_grp_tc", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "穴位", "cmpAcupDtl_main_tc", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "次序", "cmpAcupDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "sc"
                GV.addColumn(pdgAcup_detail, "针灸编号", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "针灸内容编号", "cmpAcupDtl_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "经络ID", "cmpAcupDtl_grp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "穴位ID", "cmpAcupDtl_main_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "经络", "cmpAcupDtl_grp_sc", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "穴位", "cmpAcupDtl_main_sc", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "次序", "cmpAcupDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case "en"
                GV.addColumn(pdgAcup_detail, "Acup. ID", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "Item ID", "cmpAcupDtl_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "Grp. ID", "cmpAcupDtl_grp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "Item. ID", "cmpAcupDtl_main_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "Meridian", "cmpAcupDtl_grp_en", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "Acupoint", "cmpAcupDtl_main_en", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_tc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "Order", "cmpAcupDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Case Else
                GV.addColumn(pdgAcup_detail, "針灸編號", "cmpAcup_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "針灸內容編號", "cmpAcupDtl_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "經絡ID", "cmpAcupDtl_grp_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "穴位ID", "cmpAcupDtl_main_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "經絡", "cmpAcupDtl_grp_tc", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_grp_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "穴位", "cmpAcupDtl_main_tc", 150, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_sc", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "cmpAcupDtl_main_en", 0, 0, False, True, 1, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "次序", "cmpAcupDtl_order", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "create_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_by", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                GV.addColumn(pdgAcup_detail, "", "update_dt", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
        End Select
    End Sub

    ' Personal Setting
    Public Function PersonalSetting(sStaffNo As String) As DLL_Connection.clsDB
        ' This stores a new clsDB in the shared db field and returns that same object, as the
        ' other loaders below do. The caller and db therefore refer to one instance until the next
        ' query replaces the field.
        db = New DLL_Connection.clsDB(clsSQL.PersonalSetting(sStaffNo))
        Return db
    End Function

    '  Personal Cmp Formula group Tab
    Public Function CMPPresFormulaGroup(sStaffNo As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.CMPPresFormulaGroup(sStaffNo))
        Return db
    End Function

    ' New Cmp Formula List Data
    Public Function CMPPresFormulaList(sStaffNo As String) As DLL_Connection.clsDB
        ' The group, list and detail loaders all take the staff number, so the three formula
        ' levels are loaded per staff member rather than per selected group or formula.
        ' RefreshPresDtl instead loads the detail of one formula id.
        db = New DLL_Connection.clsDB(clsSQL.CMPPresFormulaList(sStaffNo))
        Return db
    End Function

    '  Personal Cmp Formula Detail Tab
    Public Function CMPPresFormulaDtl(sStaffNo As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.CMPPresFormulaDtl(sStaffNo))
        Return db
    End Function

    '  Personal Cmp Formula group Max ID
    Public Function CMPMAXPresFormulaGroup() As String
        ' Reads the largest formula group id through db.sExReader and returns "0" when its text is
        ' empty. IIf evaluates both result arguments before choosing, so the query text is built
        ' and read twice on every call. The Integer 0 is converted to String on return, so an
        ' empty result yields "0" and a stored maximum of 17 yields "17".
        Return IIf(db.sExReader(clsSQL.CMPMAXPresFormulaGroup(), "max_cmpFormulaGrp_id").ToString() = "", 0, db.sExReader(clsSQL.CMPMAXPresFormulaGroup(), "max_cmpFormulaGrp_id").ToString())
    End Function
    '  Personal Cmp Formula list Max ID
    Public Function CMPMAXPresFormulaList() As String
        ' Uses the same empty-to-"0" reading as the group reader, applied to max_cmpFormula_id; it
        ' also runs its query twice because of IIf.
        Return IIf(db.sExReader(clsSQL.CMPMAXPresFormulaList(), "max_cmpFormula_id").ToString() = "", 0, db.sExReader(clsSQL.CMPMAXPresFormulaList(), "max_cmpFormula_id").ToString())
    End Function


    '  Personal Cmp Refresh Item Brand For Import Personal Cmp Formula
    Public Function RefreshItemBrand() As DLL_Connection.clsDB
        ' Runs clsSQL.GetItemBrand, the same query that RefreshColumnBrand runs into its own local
        ' clsDB. This result goes into db instead.
        db = New DLL_Connection.clsDB(clsSQL.GetItemBrand)
        Return db
    End Function

    'Personal Cmp fetch Dictionary Frequency Type
    Public Function GetDictSet() As DataView
        ' Returns the DataView of the new clsDB rather than the clsDB itself. The clsDB stays
        ' reachable through db until the next query replaces the field.
        db = New DLL_Connection.clsDB(clsSQL.GetDictSet())
        Return db.DataView
    End Function

    Public Function RefreshFunction() As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.GetFunctionInfo)
        Return db
    End Function

    ''' <summary>
    ''' Finds an item by exact Chinese name and long brand name in a caller-supplied DataView and
    ''' returns its herb_id. It returns "" when nothing matches or when anything throws. On a match,
    ''' the three ByRef arguments receive herb_id, herb_type as a Boolean and herb_pres_unit from
    ''' the first matching row. On no match, psItemNo becomes "" and piDispense False, while
    ''' psItemUnit keeps the value the caller passed.
    ''' </summary>
    Public Function chkBrand(pdvItemList As DataView, psItemName As String, psBrand As String, ByRef psItemNo As String, ByRef piDispense As Boolean, ByRef psItemUnit As String) As String
        Try
            ' Single quotes are doubled before they go inside the quoted filter literals, which is
            ' how DataView.RowFilter escapes them: a name A'B becomes 'A''B'. Both conditions must
            ' hold, so the same item name under another brand does not match.
            pdvItemList.RowFilter = "herb_chi_name = '" & Replace(psItemName, "'", "''") & "' and herb_brand_long = '" & Replace(psBrand, "'", "''") & "'"
            If pdvItemList.Count > 0 Then
                ' Values come from the first visible row only; if the filter matches several rows,
                ' the rest are ignored. piDispense is Boolean, so herb_type is converted
                ' implicitly: a numeric 0 gives False and any other number gives True.
                psItemNo = pdvItemList(0)("herb_id")
                piDispense = pdvItemList(0)("herb_type")
                psItemUnit = pdvItemList(0)("herb_pres_unit")
                ' The filter is cleared on both normal paths, so the caller's view shows all of
                ' its rows again after the lookup.
                pdvItemList.RowFilter = ""
            Else
                psItemNo = ""
                piDispense = False
                pdvItemList.RowFilter = ""
            End If
            Return psItemNo
        Catch ex As Exception
            ' Any exception, such as a filter naming a column the view lacks, gives the same empty
            ' result as a name that was not found.
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Passes the ordering, sequence, staff number and English-name choice straight to
    ''' clsSQL.RefreshItemDetail, and stores the resulting clsDB in db.
    ''' </summary>
    Public Function RefreshItemList(iOrder As Integer, iSequence As Integer, sStaffNo As String, ByVal psItemEngName As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.RefreshItemDetail(iOrder, iSequence, sStaffNo, psItemEngName))
        Return db
    End Function


    ' for Personal Setting 
    Public Function getPresPreparation(ByRef psPresPreparation As String()) As String()
        ' Builds the list of preparation-method names for the current language with an empty entry
        ' added, stores it in the ByRef argument and returns the same array. On any exception, the
        ' exception is passed to EL.errLog, and the argument comes back as the caller passed it,
        ' which may be Nothing.
        Try
            Dim dv As New DataView

            db = New DLL_Connection.clsDB(clsSQL.PresPreparation())
            ' The extra row has id 0, order 0 and an empty name, and it is inserted at table
            ' position 0. The empty name therefore leads the table; the array follows the order in
            ' which db.DataView presents the rows.
            Dim dr As DataRow = db.DataTable.NewRow()
            dr("presMethod_id") = 0
            dr("presMethod_order") = 0
            ' The column name is built from msLang, so tc writes and reads presMethod_name_tc. A
            ' language code with no matching column makes this line throw, which lands in the
            ' Catch.
            dr("presMethod_name_" & msLang) = ""
            db.DataTable.Rows.InsertAt(dr, 0)
            dv = db.DataView

            ' In VB, Dim lst(n) gives n + 1 elements, so dv.Count - 1 sizes the array to exactly
            ' dv.Count. If the query returned no rows, the result is a one-element array holding
            ' just the empty name.
            Dim lst(dv.Count - 1) As String
            For i As Integer = 0 To dv.Count - 1
                lst(i) = dv(i)("presMethod_name_" & msLang)
            Next
            psPresPreparation = lst
            Return psPresPreparation
        Catch ex As Exception
            EL.errLog(ex, "")
            Return psPresPreparation
        End Try
    End Function

    ''' <summary>
    ''' Builds the unit list for the current language: three fixed units followed by the ones from
    ''' clsSQL.GetItemUnit, stored in psUnit and returned. It uses a local clsDB, so db is not
    ''' touched. There is no Try here, so a query or column failure propagates to the caller.
    ''' </summary>
    Public Function RefreshColumnUnit(ByRef psUnit As String()) As String()
        Dim dv As New DataView
        Dim dr As DataRow
        Dim cls As New DLL_Connection.clsDB(clsSQL.GetItemUnit())
        dv = cls.DataView

        ' NewRow creates a row with the table's schema that is not part of the table until
        ' InsertAt adds it. Each fixed row sets only herb_pres_unit; its other columns keep their
        ' defaults.
        With cls.DataSet.Tables(0)
            dr = .NewRow
            Select Case msLang
                Case "tc" : dr("herb_pres_unit") = "錢"
                Case "sc" : dr("herb_pres_unit") = "钱"
                Case "en" : dr("herb_pres_unit") = "qian"
                Case Else : dr("herb_pres_unit") = "錢"
            End Select
            ' Every InsertAt uses position 0, so the row inserted last ends up first. In Tables(0)
            ' the order becomes 克(濃), 克, 錢 for tc (g(Conc.), g, qian for en), followed by the rows
            ' from GetItemUnit.
            .Rows.InsertAt(dr, 0)

            dr = .NewRow
            Select Case msLang
                Case "tc" : dr("herb_pres_unit") = "克"
                Case "sc" : dr("herb_pres_unit") = "克"
                Case "en" : dr("herb_pres_unit") = "g"
                Case Else : dr("herb_pres_unit") = "克"
            End Select
            .Rows.InsertAt(dr, 0)

            dr = .NewRow
            Select Case msLang
                Case "tc" : dr("herb_pres_unit") = "克(濃)"
                Case "sc" : dr("herb_pres_unit") = "克(浓)"
                Case "en" : dr("herb_pres_unit") = "g(Conc.)"
                Case Else : dr("herb_pres_unit") = "克(濃)"
            End Select
            .Rows.InsertAt(dr, 0)
        End With

        ' The array is sized from dv.Count after the inserts. As long as dv shows Tables(0), it
        ' holds the three fixed units plus every queried unit. A DBNull herb_pres_unit in a
        ' queried row cannot be converted to String and throws out of this method.
        Dim lst(dv.Count - 1) As String
        For i As Integer = 0 To dv.Count - 1
            lst(i) = dv(i)("herb_pres_unit")
        Next
        psUnit = lst
        Return psUnit
    End Function

    ''' <summary>
    ''' Builds the brand list the same way RefreshColumnUnit builds units, using herb_brand. One
    ''' fixed per-language default brand is inserted at position 0, ahead of the GetItemBrand rows.
    ''' It also uses a local clsDB and has no Try.
    ''' </summary>
    Public Function RefreshColumnBrand(ByRef psBrand As String()) As String()
        Dim dv As New DataView
        Dim dr As DataRow
        Dim cls As New DLL_Connection.clsDB(clsSQL.GetItemBrand())
        dv = cls.DataView
        With cls.DataSet.Tables(0)
            dr = .NewRow
            Select Case msLang
                Case "tc" : dr("herb_brand") = "農本方"
                Case "sc" : dr("herb_brand") = "农本方"
                Case "en" : dr("herb_brand") = "Nong's"
                Case Else : dr("herb_brand") = "農本方"
            End Select
            .Rows.InsertAt(dr, 0)
        End With


        Dim lst(dv.Count - 1) As String
        For i As Integer = 0 To dv.Count - 1
            lst(i) = dv(i)("herb_brand")
        Next
        psBrand = lst
        Return psBrand
    End Function


    ''' <summary>
    ''' Loads the detail rows of one formula by its id, unlike CMPPresFormulaDtl, which loads by
    ''' staff number; the result replaces db.
    ''' </summary>
    Public Function RefreshPresDtl(ByVal cmpFormulaID As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.GetPresDetail(cmpFormulaID))
        Return db
    End Function

    ''' <summary>
    ''' The acupuncture group, list and detail loaders take the staff number just as the three
    ''' formula loaders do, and each replaces db with its result.
    ''' </summary>
    Public Function AcupGroup(sStaffNo As String) As DLL_Connection.clsDB
        '  Personal Cmp Acup group Tab
        db = New DLL_Connection.clsDB(clsSQL.AcupGroup(sStaffNo))
        Return db
    End Function

    Public Function AcupList(sStaffNo As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.AcupList(sStaffNo))
        Return db
    End Function

    Public Function AcupDtl(sStaffNo As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.AcupDtl(sStaffNo))
        Return db
    End Function

    ''' <summary>
    ''' Uses the same empty-to-"0" reading as CMPMAXPresFormulaGroup, applied to the largest
    ''' acupuncture group id. The query runs twice per call because IIf evaluates both results.
    ''' </summary>
    Public Function MAXAcupGroup() As String
        Return IIf(db.sExReader(clsSQL.MAXAcupGroup(), "max_cmpAcupGrp_id").ToString() = "", 0, db.sExReader(clsSQL.MAXAcupGroup(), "max_cmpAcupGrp_id").ToString())
    End Function
    '  Personal Cmp Acup list Max ID
    Public Function MAXAcupList() As String
        ' Uses the same reading for max_cmpAcup_id: an empty result gives "0", otherwise the
        ' stored text is returned.
        Return IIf(db.sExReader(clsSQL.MAXAcupList(), "max_cmpAcup_id").ToString() = "", 0, db.sExReader(clsSQL.MAXAcupList(), "max_cmpAcup_id").ToString())
    End Function

    ''' <summary>
    ''' Chooses one of two lookup queries by which optional argument is supplied; a non-Nothing
    ''' dbAcupGrp wins even when dbAcupMain is also given. Only whether each argument is Nothing is
    ''' checked, not its content. When both are Nothing, no query runs and the current db is
    ''' returned as it stands.
    ''' </summary>
    Public Function RefreshAcupoint(Optional dbAcupGrp As DLL_Connection.clsDB = Nothing, Optional dbAcupMain As DLL_Connection.clsDB = Nothing) As DLL_Connection.clsDB
        If dbAcupGrp IsNot Nothing Then
            db = New DLL_Connection.clsDB(clsSQL.GetAcupGroup)
        ElseIf dbAcupMain IsNot Nothing Then
            db = New DLL_Connection.clsDB(clsSQL.GetAcupMain())
        End If
        Return db
    End Function

    ''' <summary>
    ''' Loads the detail rows of one acupuncture record by its id into db, in the same way
    ''' RefreshPresDtl does for a formula.
    ''' </summary>
    Public Function RefreshAcupDtl(ByVal cmpAcupID As String) As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.GetAcupDetail(cmpAcupID))
        Return db
    End Function

    ''' <summary>
    ''' Builds a filter string for acupuncture points. It always holds a condition on acupGrp_id;
    ''' when a key is given and a control is passed, an AND clause narrows the points by the
    ''' control's Name. With acupMain_pinyin, the labels select initial letters in groups of three,
    ''' A–C for lblAAcup through V–X for lblHAcup, with Y–Z for lblMoreAcup. The * wildcard follows
    ''' DataView.RowFilter LIKE syntax.
    ''' </summary>
    Public Function RefreshAcupMain(ByVal iAcupKey As String, ByVal sFreqType As String, Optional ctrlName As Control = Nothing) As String
        Dim sCriteria As String = ""

        ' A key that is empty or only spaces skips the whole narrowing step, even when a control
        ' is passed, and leaves just the group condition. A Nothing key throws from Trim before
        ' anything is built.
        If iAcupKey.Trim.Length > 0 Then
            If ctrlName IsNot Nothing Then
                sCriteria &= " AND "
                If sFreqType = "acupMain_pinyin" Then
                    Select Case ctrlName.Name
                        ' lblAllAcup matches every non-null value with a bare * pattern. The other
                        ' pinyin labels test only the first letter against their three letters
                        ' (two for lblMoreAcup).
                        Case "lblAllAcup" : sCriteria &= " (" & sFreqType & " like '*')"
                        Case "lblAAcup"
                            sCriteria &= " (" & sFreqType & " like 'A*' or "
                            sCriteria &= sFreqType & " like 'B*' or "
                            sCriteria &= sFreqType & " like 'C*' )"
                        Case "lblBAcup"
                            sCriteria &= " (" & sFreqType & " like 'D*' or "
                            sCriteria &= sFreqType & " like 'E*' or "
                            sCriteria &= sFreqType & " like 'F*' )"
                        Case "lblCAcup"
                            sCriteria &= " (" & sFreqType & " like 'G*' or "
                            sCriteria &= sFreqType & " like 'H*' or "
                            sCriteria &= sFreqType & " like 'I*' )"
                        Case "lblDAcup"
                            sCriteria &= " (" & sFreqType & " like 'J*' or "
                            sCriteria &= sFreqType & " like 'K*' or "
                            sCriteria &= sFreqType & " like 'L*' )"
                        Case "lblEAcup"
                            sCriteria &= " (" & sFreqType & " like 'M*' or "
                            sCriteria &= sFreqType & " like 'N*' or "
                            sCriteria &= sFreqType & " like 'O*' )"
                        Case "lblFAcup"
                            sCriteria &= " (" & sFreqType & " like 'P*' or "
                            sCriteria &= sFreqType & " like 'Q*' or "
                            sCriteria &= sFreqType & " like 'R*' )"
                        Case "lblGAcup"
                            sCriteria &= " (" & sFreqType & " like 'S*' or "
                            sCriteria &= sFreqType & " like 'T*' or "
                            sCriteria &= sFreqType & " like 'U*' )"
                        Case "lblHAcup"
                            sCriteria &= " (" & sFreqType & " like 'V*' or "
                            sCriteria &= sFreqType & " like 'W*' or "
                            sCriteria &= sFreqType & " like 'X*' )"
                        Case "lblMoreAcup"
                            sCriteria &= " (" & sFreqType & " like 'Y*' or "
                            sCriteria &= sFreqType & " like 'Z*' )"
                    End Select
                ElseIf sFreqType = "acupMain_stk_no" Then
                    ' For stroke counts, the labels select counts in groups of three: 1–3 for
                    ' lblAAcup through 22–24 for lblHAcup.
                    Select Case ctrlName.Name
                        ' lblAllAcup accepts any positive count, and lblMoreAcup accepts counts
                        ' above 24. Together with the eight groups of three, the labels after
                        ' lblAllAcup cover every positive count exactly once.
                        Case "lblAllAcup" : sCriteria &= "(" & sFreqType & " > 0 )"
                        Case "lblAAcup"
                            sCriteria &= " (" & sFreqType & " = 1 or "
                            sCriteria &= sFreqType & " = 2 or "
                            sCriteria &= sFreqType & " = 3 )"
                        Case "lblBAcup"
                            sCriteria &= " (" & sFreqType & " = 4 or "
                            sCriteria &= sFreqType & " = 5 or "
                            sCriteria &= sFreqType & " = 6 )"
                        Case "lblCAcup"
                            sCriteria &= " (" & sFreqType & " = 7 or "
                            sCriteria &= sFreqType & " = 8 or "
                            sCriteria &= sFreqType & " = 9 )"
                        Case "lblDAcup"
                            sCriteria &= " (" & sFreqType & " = 10 or "
                            sCriteria &= sFreqType & " = 11 or "
                            sCriteria &= sFreqType & " = 12 )"
                        Case "lblEAcup"
                            sCriteria &= " (" & sFreqType & " = 13 or "
                            sCriteria &= sFreqType & " = 14 or "
                            sCriteria &= sFreqType & " = 15 )"
                        Case "lblFAcup"
                            sCriteria &= " (" & sFreqType & " = 16 or "
                            sCriteria &= sFreqType & " = 17 or "
                            sCriteria &= sFreqType & " = 18 )"
                        Case "lblGAcup"
                            sCriteria &= " (" & sFreqType & " = 19 or "
                            sCriteria &= sFreqType & " = 20 or "
                            sCriteria &= sFreqType & " = 21 )"
                        Case "lblHAcup"
                            sCriteria &= " (" & sFreqType & " = 22 or "
                            sCriteria &= sFreqType & " = 23 or "
                            sCriteria &= sFreqType & " = 24 )"
                        Case "lblMoreAcup"
                            sCriteria &= " (" & sFreqType & " > 24 )"
                    End Select
                End If
            End If
        End If

        ' Worked example: key "5", sFreqType acupMain_stk_no and a control named lblBAcup give
        ' acupGrp_id = '5' AND (acupMain_stk_no = 4 or acupMain_stk_no = 5 or acupMain_stk_no = 6
        ' ), with extra spaces. Quotes in the key are doubled as in chkBrand, and the group
        ' condition goes in front of the clause built above.
        sCriteria = " acupGrp_id = '" & Replace(iAcupKey, "'", "''") & "' " & sCriteria
        Return sCriteria
    End Function

    ''' <summary>
    ''' Returns the stroke count that ChineseChar reports for psItem. CChar of a string takes only
    ''' its first character, so a multi-character name yields the strokes of its first character
    ''' alone, and "A" followed by Chinese text is judged by the A.
    ''' </summary>
    Public Function iItemStroke(ByVal psItem As String) As Integer
        Dim c As ChineseChar = Nothing

        Try
            If ChineseChar.IsValidChar(CChar(psItem)) Then
                c = New ChineseChar(CChar(psItem))
                Return c.StrokeNumber
            End If
            ' A first character that ChineseChar does not accept, such as a digit or a Latin
            ' letter, counts as 1 stroke. That is the same value the error path returns, so 1 does
            ' not distinguish a real one-stroke character from a fallback.
            Return 1
        Catch ex As Exception
            ' After the exception is passed to EL.errLog, the count is 1, as for an unrecognised
            ' character.
            EL.errLog(ex, "")
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Returns the pinyin initials of the Chinese characters in psItem and skips every character
    ''' ChineseChar does not accept. For each valid character it takes the first letter of
    ''' Pinyins(0), the library's first listed reading, so a character with several readings
    ''' contributes the initial of that first one. For example, 中国 gives "ZG", "A中" gives "Z" and an
    ''' empty string gives "". A Nothing input throws in ToCharArray, before the Try, and the
    ''' exception reaches the caller.
    ''' </summary>
    Public Function sItemPinyin(ByVal psItem As String) As String
        Dim c As ChineseChar = Nothing
        Dim chars() As Char = psItem.ToCharArray
        Dim sInitials As String = ""

        Try
            'Return pinyin Upper Case
            For i As Integer = 0 To chars.Length - 1
                If ChineseChar.IsValidChar(chars(i)) Then
                    c = New ChineseChar(chars(i))
                    ' An exception inside the loop discards the initials collected so far: the
                    ' Catch passes it to EL.errLog and returns "" rather than a partial result.
                    sInitials &= c.Pinyins(0).Substring(0, 1)
                End If
            Next
            Return sInitials

        Catch ex As Exception
            EL.errLog(ex, "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Loads item brands through clsSQL.frmConcultation_GetItemBrand, a different query from the
    ''' GetItemBrand used by RefreshItemBrand and RefreshColumnBrand; the result is stored in db.
    ''' </summary>
    Public Function RefreshDefaultItemBrand() As DLL_Connection.clsDB
        db = New DLL_Connection.clsDB(clsSQL.frmConcultation_GetItemBrand)
        Return db
    End Function

    ''' <summary>
    ''' The parameters have no declared type, so they arrive as Object and are passed through CStr
    ''' to clsSQL.FetchBrandByLang. The query's clsDB replaces db.
    ''' </summary>
    Public Function sFetchBrandByLang(psBrand, psLang) As String
        db = New DLL_Connection.clsDB(clsSQL.FetchBrandByLang(CStr(psBrand), CStr(psLang)))
        ' When no row is found, the fallback text meaning all brands comes from the instance's
        ' msLang, not from psLang, so a tc instance asked for an en brand still gets 全部. When rows
        ' are found, herb_brand of the first row is returned and any others are ignored.
        If db.DataTable.Rows.Count = 0 Then
            Select Case msLang
                Case "tc" : Return "全部"
                Case "sc" : Return "全部"
                Case "en" : Return "All"
                Case Else : Return "全部"
            End Select
        Else
            Return db.DataTable.Rows(0).Item("herb_brand").ToString()
        End If


    End Function


    ''' <summary>
    ''' Translates a type value between languages. Any of the three spellings of the single form
    ''' maps to the single form of psLang. Every other value, including an unmatched spelling, maps
    ''' to the combined form. For example, ("单", "en") gives "Single" and ("Combo", "sc") gives "复";
    ''' an unknown psLang uses the tc forms. Unlike most methods here, it reads its psLang argument,
    ''' not msLang.
    ''' </summary>
    Public Function sFetchTypeByLang(ByVal psType As String, ByVal psLang As String) As String
        Select Case psLang
            Case "tc"

                Select Case psType
                    Case "單", "单", "Single" : Return "單"
                    Case Else : Return "複"
                End Select
            Case "sc"
                Select Case psType
                    Case "單", "单", "Single" : Return "单"
                    Case Else : Return "复"
                End Select
            Case "en"
                Select Case psType
                    Case "單", "单", "Single" : Return "Single"
                    Case Else : Return "Combo"
                End Select
            Case Else
                Select Case psType
                    Case "單", "单", "Single" : Return "單"
                    Case Else : Return "複"
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Reads the highest existing id of a column through clsSQL.fetchMaxFreqID and db.sExReader and
    ''' rewrites it under psLocationID with a nine-digit, zero-padded number. It does not add one: a
    ''' stored maximum of X-000000042 with location Y gives Y-000000042. With no stored value the
    ''' result is psLocationID-000000001. On any error, it passes the exception to EL.errLog and
    ''' returns "".
    ''' </summary>
    Public Function sFreqMaxID(psColName As String, _
                               psTblName As String, _
                               ByVal psLocationID As String) As String


        Dim sRet As String
        Try
            sRet = db.sExReader(clsSQL.fetchMaxFreqID(psColName, psTblName), "max_id").ToString.Trim
            If sRet = "" Then
                sRet = psLocationID & "-000000001"
            Else
                ' Only the text after the last hyphen is parsed; a value without a hyphen is
                ' parsed whole, because LastIndexOf returns -1 and -1 + 1 is 0. CInt drops leading
                ' zeros and PadLeft restores them, so 000000042 becomes 42 and then 000000042
                ' again. PadLeft leaves a ten-digit number as it is. Non-numeric text, or a value
                ' above Integer.MaxValue, throws into the Catch.
                sRet = psLocationID & "-" & Convert.ToString(CInt(sRet.Substring(sRet.LastIndexOf("-") + 1))).PadLeft(9, "0"c)
            End If
            Return sRet
        Catch ex As Exception
            EL.errLog(ex, "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes the pending changes of the acupuncture group, list and detail tables, in that order,
    ''' with one bExNonQuery per changed row, then commits once at the end. The mode argument to the
    ''' clsSQL save builders follows row state: 0 for Added, 1 for Modified, 2 for Deleted. The
    ''' first failing statement shows a per-language failure box and returns False at once, so later
    ''' rows and the commit are not reached. An exception returns False after EL.errLog, with no
    ''' box.
    ''' </summary>
    Public Function bSaveCMPAcupGrp(pdbAcupGrp As DLL_Connection.clsDB, pdbAcupMain As DLL_Connection.clsDB, pdbAcupDtl As DLL_Connection.clsDB, ByVal psStaff As String, ByVal psLocationID As String) As Boolean
        Try
            Dim tdb As New DLL_Connection.clsDB
            ' Both ids are read before the transaction begins and stay fixed for the whole save.
            ' Every added group therefore passes the same sCMPGroupMax_id, and every added list
            ' and detail row the same sCMPListMax_id, to the SQL builders. If sFreqMaxID fails, it
            ' yields "" here and the save goes on.
            Dim sCMPGroupMax_id As String = sFreqMaxID("cmpAcupGrp_id", "cmp_acupoint_group", psLocationID)
            Dim sCMPListMax_id As String = sFreqMaxID("cmpAcup_id", "cmp_acupoint", psLocationID)

            'save Acup Grp
            tdb.beginTransaction(True, "")
            ' GetChanges returns a copy holding only added, modified and deleted rows, or Nothing
            ' when there are none; an empty DataTable is used then, so the loop runs zero times.
            ' IIf evaluates both arguments, so GetChanges is called twice and a new DataTable is
            ' created even when changes exist. Because this is a copy, nothing here calls
            ' AcceptChanges on the caller's table, and its rows keep their states after the save.
            Dim dtAcupGrp As Object = IIf(pdbAcupGrp.DataTable.GetChanges() Is Nothing, New DataTable, pdbAcupGrp.DataTable.GetChanges())
            For index As Integer = 0 To dtAcupGrp.Rows.Count - 1
                ' The variable is typed Object, so Rows, RowState and Item are resolved late at
                ' run time. Unchanged rows are not in the copy, and any other state is skipped by
                ' this Select Case.
                Select Case dtAcupGrp.Rows(index).RowState
                    Case DataRowState.Added
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupGrp(0, psLocationID, sCMPGroupMax_id, dtAcupGrp.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Modified
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupGrp(1, psLocationID, "", dtAcupGrp.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    ' A deleted row's current values cannot be read; ADO.NET throws
                    ' DeletedRowInaccessibleException. RejectChanges first restores the copy's row
                    ' to its original values so that cmpAcupGrp_id can be taken. RowState was
                    ' already evaluated by the Select Case, and the row stays in the copy, so the
                    ' loop index stays valid.
                    Case DataRowState.Deleted
                        dtAcupGrp.Rows(index).RejectChanges()
                        ' The group's list rows are deleted before the group itself: the group id
                        ' is passed with mode 2 to SaveCMPAcupMain, with Nothing as the row. The
                        ' group is therefore removed only after the rows filed under its id are
                        ' gone.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupMain(2, psLocationID, "", "", Nothing, dtAcupGrp.Rows(index).Item("cmpAcupGrp_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupGrp(2, psLocationID, "", Nothing, dtAcupGrp.Rows(index).Item("cmpAcupGrp_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next

            'save Acup List
            dtAcupGrp = Nothing
            ' Lists are written only after every group change, so an added list row is written
            ' after any group added in the same save.
            Dim dtAcupMain As Object = IIf(pdbAcupMain.DataTable.GetChanges() Is Nothing, New DataTable, pdbAcupMain.DataTable.GetChanges())
            For index As Integer = 0 To dtAcupMain.Rows.Count - 1
                Select Case dtAcupMain.Rows(index).RowState
                    Case DataRowState.Added
                        ' Added list rows receive both ids read before the transaction: the group
                        ' id and the list id.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupMain(0, psLocationID, sCMPGroupMax_id, sCMPListMax_id, dtAcupMain.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Modified
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupMain(1, psLocationID, "", "", dtAcupMain.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Deleted
                        ' As with groups, a deleted list row is restored so its cmpAcup_id can be
                        ' read. Its details are deleted first, by that id with Nothing as the row,
                        ' and then the list row itself, for which both the restored row and the id
                        ' are passed.
                        dtAcupMain.Rows(index).RejectChanges()
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupDetail(2, psLocationID, "", Nothing, dtAcupMain.Rows(index).Item("cmpAcup_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupMain(2, psLocationID, "", "", dtAcupMain.Rows(index), dtAcupMain.Rows(index).Item("cmpAcup_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next

            'save Acup Detial
            dtAcupMain = Nothing
            ' Details come last, after their groups and lists. An added detail passes
            ' sCMPListMax_id, the same list id given to added list rows.
            Dim dtAcupDtl As Object = IIf(pdbAcupDtl.DataTable.GetChanges() Is Nothing, New DataTable, pdbAcupDtl.DataTable.GetChanges())
            For index As Integer = 0 To dtAcupDtl.Rows.Count - 1
                Select Case dtAcupDtl.Rows(index).RowState
                    Case DataRowState.Added
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupDetail(0, psLocationID, sCMPListMax_id, dtAcupDtl.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Modified
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupDetail(1, psLocationID, "", dtAcupDtl.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Deleted
                        dtAcupDtl.Rows(index).RejectChanges()
                        ' The row is passed, so the delete is keyed by its cmpAcup_id and
                        ' cmpAcupDtl_id and removes that point alone.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPAcupDetail(2, psLocationID, "", dtAcupDtl.Rows(index), dtAcupDtl.Rows(index).Item("cmpAcup_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next
            dtAcupDtl = Nothing
            ' This is reached only when every changed row of all three tables succeeded. A False
            ' from bCommitTransaction shows the same failure box as a failed statement and returns
            ' False.
            If tdb.bCommitTransaction(True) Then
                Return True
            Else
                Select Case msLang
                    Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                    Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                    Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                    Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                End Select
                Return False
            End If

        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same sequence as bSaveCMPAcupGrp, applied to herbal formulas: groups, then
    ''' formulas, then formula details. The modes are 0, 1 and 2 by row state, and the group and
    ''' formula ids are read through sFreqMaxID before the transaction. A deleted group first
    ''' deletes its formulas by group id; a deleted formula first deletes its details by formula id.
    ''' The first failure shows the per-language box and returns False without reaching the commit.
    ''' </summary>
    Public Function bSaveCMPFromula(pdbpresGrp As DLL_Connection.clsDB, pdbpresMain As DLL_Connection.clsDB, pdbpresDtl As DLL_Connection.clsDB, ByVal psStaff As String, ByVal psLocationID As String) As Boolean
        Try
            Dim tdb As New DLL_Connection.clsDB
            Dim sCMPGroupMax_id As String = sFreqMaxID("cmpFormulaGrp_id", "cmp_Formula_group", psLocationID)
            Dim sCMPListMax_id As String = sFreqMaxID("cmpFormula_id", "cmp_Formula", psLocationID)

            'save pres Grp
            tdb.beginTransaction(True, "")
            ' Group changes are taken from a GetChanges copy exactly as in the acupuncture save,
            ' so the caller's table keeps its row states. With no changes, the empty DataTable
            ' gives zero iterations.
            Dim dtPresGrp As Object = IIf(pdbpresGrp.DataTable.GetChanges() Is Nothing, New DataTable, pdbpresGrp.DataTable.GetChanges())
            For index As Integer = 0 To dtPresGrp.Rows.Count - 1
                Select Case dtPresGrp.Rows(index).RowState
                    Case DataRowState.Added
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaGrp(0, psLocationID, sCMPGroupMax_id, dtPresGrp.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Modified
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaGrp(1, psLocationID, "", dtPresGrp.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Deleted
                        ' RejectChanges makes the deleted copy readable again, so its
                        ' cmpFormulaGrp_id can be passed first to the formula delete and then to
                        ' the group delete.
                        dtPresGrp.Rows(index).RejectChanges()
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaMain(2, psLocationID, "", "", Nothing, dtPresGrp.Rows(index).Item("cmpFormulaGrp_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaGrp(2, psLocationID, "", Nothing, dtPresGrp.Rows(index).Item("cmpFormulaGrp_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next

            'save pres List
            dtPresGrp = Nothing
            ' Formulas are written after all group changes, so any group added in this save is
            ' written before the formulas that follow it.
            Dim dtPresMain As Object = IIf(pdbpresMain.DataTable.GetChanges() Is Nothing, New DataTable, pdbpresMain.DataTable.GetChanges())
            For index As Integer = 0 To dtPresMain.Rows.Count - 1
                Select Case dtPresMain.Rows(index).RowState
                    Case DataRowState.Added
                        ' A new formula row passes both the group id and the formula id read
                        ' before the transaction.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaMain(0, psLocationID, sCMPGroupMax_id, sCMPListMax_id, dtPresMain.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Modified
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaMain(1, psLocationID, "", "", dtPresMain.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Deleted
                        dtPresMain.Rows(index).RejectChanges()
                        ' The details of a deleted formula go first, keyed by its id with Nothing
                        ' as the row, and then the formula row itself with both row and id.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaDetail(2, psLocationID, "", Nothing, dtPresMain.Rows(index).Item("cmpFormula_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaMain(2, psLocationID, "", "", dtPresMain.Rows(index), dtPresMain.Rows(index).Item("cmpFormula_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next

            'save Pres Detial
            dtPresMain = Nothing
            ' Detail rows come last. Added ones pass the formula id read before the transaction,
            ' the same value given to added formula rows.
            Dim dtPresDtl As Object = IIf(pdbpresDtl.DataTable.GetChanges() Is Nothing, New DataTable, pdbpresDtl.DataTable.GetChanges())
            For index As Integer = 0 To dtPresDtl.Rows.Count - 1
                Select Case dtPresDtl.Rows(index).RowState
                    Case DataRowState.Added
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaDetail(0, psLocationID, sCMPListMax_id, dtPresDtl.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Modified
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaDetail(1, psLocationID, "", dtPresDtl.Rows(index), ""), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Deleted
                        dtPresDtl.Rows(index).RejectChanges()
                        ' The row is passed, so the delete is keyed by its cmpFormula_id and herb_id
                        ' and removes that herb alone.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPFormulaDetail(2, psLocationID, "", dtPresDtl.Rows(index), dtPresDtl.Rows(index).Item("cmpFormula_id").ToString()), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next
            dtPresDtl = Nothing
            ' The commit runs once, after all three tables; a False result shows the failure box
            ' and returns False.
            If tdb.bCommitTransaction(True) Then
                Return True
            Else
                Select Case msLang
                    Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                    Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                    Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                    Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                End Select
                Return False
            End If

        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Writes the changed personal-setting rows through clsSQL.SaveCMPPersonalSetting inside one
    ''' transaction, with one statement per row. Only Modified and Added rows produce a statement; a
    ''' Deleted row in the copy matches neither case and is passed over. The first failure shows the
    ''' per-language box and returns False.
    ''' </summary>
    Public Function bSaveCMPSetting(pdbPersonalSetting As DLL_Connection.clsDB, ByVal psStaff As String, ByVal psLocationID As String) As Boolean
        Try
            Dim tdb As New DLL_Connection.clsDB
            Dim sCMPGroupMax_id As String = sFreqMaxID("cmpFormulaGrp_id", "cmp_Formula_group", psLocationID)
            Dim sCMPListMax_id As String = sFreqMaxID("cmpFormula_id", "cmp_Formula", psLocationID)

            'save personal setting
            tdb.beginTransaction(True, "")
            ' As in the other saves, a GetChanges copy is used, with an empty DataTable when there
            ' are no changes, so the caller's table keeps its row states.
            Dim dtSetting As Object = IIf(pdbPersonalSetting.DataTable.GetChanges() Is Nothing, New DataTable, pdbPersonalSetting.DataTable.GetChanges())
            For index As Integer = 0 To dtSetting.Rows.Count - 1
                Select Case dtSetting.Rows(index).RowState
                    Case DataRowState.Modified
                        ' Modified rows pass DataRowState.Modified, and Added rows pass their own
                        ' RowState, which inside that case is Added. Either way, the builder
                        ' receives the row's state as its third argument.
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPPersonalSetting(psLocationID, dtSetting.Rows(index), DataRowState.Modified), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                    Case DataRowState.Added
                        If Not tdb.bExNonQuery(clsSQL.SaveCMPPersonalSetting(psLocationID, dtSetting.Rows(index), dtSetting.Rows(index).RowState), True, "", "tcma") Then
                            Select Case msLang
                                Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                                Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                                Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                                Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            End Select
                            Return False
                        End If
                End Select
            Next
            dtSetting = Nothing
            ' The commit is reached only when every setting row succeeded; a False from
            ' bCommitTransaction shows the failure box.
            If tdb.bCommitTransaction(True) Then
                Return True
            Else
                Select Case msLang
                    Case "tc" : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                    Case "sc" : MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                    Case "en" : MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                    Case Else : MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                End Select
                Return False
            End If

        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try
    End Function

End Class
