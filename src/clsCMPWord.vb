' Keeps a staff member's frequently used words, grouped by type, for display and editing in two
' DataGridViews. fetchCMPWordGrp and fetchCMPWordContent load the groups and the words into
' dbWordGrp and dbWordContent and bind the grids. filterCMPWord narrows the word view to one
' group, matching any of its three language spellings. modifyCMPWordContent stages adds, edits and
' deletes in the in-memory table after checking for blanks and duplicates, and saveCMPWord writes
' those staged rows inside one transaction. fetchCMPWordContent must run before
' modifyCMPWordContent, saveCMPWord or bHasChange, because they all work on the table it loads.
Imports System.Windows.Forms
Imports System.Data
Imports DLL_Connection
Imports DLL_Error_Log
Imports DLL_SQL
Imports DLL_Others

''' <summary>
''' msLang decides every grid header and message box text. The codes are "tc", "sc" and "en", and
''' any other value gets the "tc" text.
''' </summary>
Public Class clsCMPWord

    Dim EL As New DLL_Error_Log.clsErrorLog
    Dim clsOther As New DLL_Others.clsOther
    Dim clsSQL As New DLL_SQL.clsSQL

    ''' <summary>
    ''' Each fetch replaces these holders with new ones, so any view taken from them before a later
    ''' fetch no longer reflects the data that saveCMPWord writes.
    ''' </summary>
    Dim dbWordGrp As New clsDB
    Dim dbWordContent As New clsDB

    ''' <summary>
    ''' When true, the duplicate check in modifyCMPWordContent leaves out the row being edited, so
    ''' keeping its own text is not reported as a duplicate.
    ''' </summary>
    Dim bEditMode As Boolean
    Dim msLang As String = "tc"
    Dim miGuard As String = 0

    ''' <summary>
    ''' The parameter has the same name as the field, so Me. is needed to assign the field instead
    ''' of the parameter.
    ''' </summary>
    Public Sub New(ByVal msLang As String, ByVal piGuard As Integer)
        Me.msLang = msLang
        miGuard = piGuard
    End Sub

#Region "Property"
    Public Property EditMode() As Boolean
        Get
            Return bEditMode
        End Get
        Set(ByVal Value As Boolean)
            bEditMode = Value
        End Set
    End Property
#End Region

#Region "Method"
    ''' <summary>
    ''' Each group can be stored under any of three spellings, one per language code. A default
    ''' group is added only when none of its spellings is present, and it is added in the current
    ''' language. These added rows exist only in memory, because saveCMPWord writes only
    ''' dbWordContent.
    ''' </summary>
    Public Sub fetchCMPWordGrp(ByVal pgrd As Windows.Forms.DataGridView, ByVal psStaffID As String)
        Try
            'Data

            dbWordGrp = New clsDB(clsSQL.fetchCMPWordGroup(psStaffID))
            ' For example, if the query returned a row "Complaint" and msLang is "tc", this Select
            ' finds one row, so no "現病史" row is added.
            If dbWordGrp.DataTable.Select("cmpWord_type = '現病史' OR cmpWord_type = '现病史' OR cmpWord_type = 'Complaint'").Length = 0 Then
                Select Case msLang
                    Case "tc"
                        ' Rows.Add with a single value fills only the table's first column. Every
                        ' other column of the new row keeps its default.
                        dbWordGrp.DataTable.Rows.Add("現病史")
                    Case "sc"
                        dbWordGrp.DataTable.Rows.Add("现病史")
                    Case "en"
                        dbWordGrp.DataTable.Rows.Add("Complaint")
                    Case Else
                        dbWordGrp.DataTable.Rows.Add("現病史")
                End Select
            End If

            If dbWordGrp.DataTable.Select("cmpWord_type = '脈診' OR cmpWord_type = '脉诊' OR cmpWord_type = 'Pulse'").Length = 0 Then
                Select Case msLang
                    Case "tc"
                        dbWordGrp.DataTable.Rows.Add("脈診")
                    Case "sc"
                        dbWordGrp.DataTable.Rows.Add("脉诊")
                    Case "en"
                        dbWordGrp.DataTable.Rows.Add("Pulse")
                    Case Else
                        dbWordGrp.DataTable.Rows.Add("脈診")
                End Select
            End If

            If dbWordGrp.DataTable.Select("cmpWord_type = '舌診' OR cmpWord_type = '舌诊' OR cmpWord_type = 'Tongue'").Length = 0 Then
                Select Case msLang
                    Case "tc"
                        dbWordGrp.DataTable.Rows.Add("舌診")
                    Case "sc"
                        dbWordGrp.DataTable.Rows.Add("舌诊")
                    Case "en"
                        dbWordGrp.DataTable.Rows.Add("Tongue")
                    Case Else
                        dbWordGrp.DataTable.Rows.Add("舌診")
                End Select
            End If

            If dbWordGrp.DataTable.Select("cmpWord_type = '病名' OR cmpWord_type = '病名' OR cmpWord_type = 'Diagnosis'").Length = 0 Then
                Select Case msLang
                    Case "tc"
                        dbWordGrp.DataTable.Rows.Add("病名")
                    Case "sc"
                        dbWordGrp.DataTable.Rows.Add("病名")
                    Case "en"
                        dbWordGrp.DataTable.Rows.Add("Diagnosis")
                    Case Else
                        dbWordGrp.DataTable.Rows.Add("病名")
                End Select
            End If

            If dbWordGrp.DataTable.Select("cmpWord_type = '證型' OR cmpWord_type = '证型' OR cmpWord_type = 'Syndrome'").Length = 0 Then
                Select Case msLang
                    Case "tc"
                        dbWordGrp.DataTable.Rows.Add("證型")
                    Case "sc"
                        dbWordGrp.DataTable.Rows.Add("证型")
                    Case "en"
                        dbWordGrp.DataTable.Rows.Add("Syndrome")
                    Case Else
                        dbWordGrp.DataTable.Rows.Add("證型")
                End Select
            End If

            If dbWordGrp.DataTable.Select("cmpWord_type = '治則治法' OR cmpWord_type = '治则治法' OR cmpWord_type = 'Treatment'").Length = 0 Then
                Select Case msLang
                    Case "tc"
                        dbWordGrp.DataTable.Rows.Add("治則治法")
                    Case "sc"
                        dbWordGrp.DataTable.Rows.Add("治则治法")
                    Case "en"
                        dbWordGrp.DataTable.Rows.Add("Treatment")
                    Case Else
                        dbWordGrp.DataTable.Rows.Add("治則治法")
                End Select
            End If

            ' The grid is unbound before its columns are set up and then bound to the new view
            ' afterward.
            pgrd.DataSource = Nothing
            'Column 
            Select Case msLang
                Case "tc"
                    clsOther.addColumn(pgrd, "類別", "cmpWord_type", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Case "sc"
                    clsOther.addColumn(pgrd, "类别", "cmpWord_type", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Case "en"
                    clsOther.addColumn(pgrd, "Type", "cmpWord_type", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Case Else
                    clsOther.addColumn(pgrd, "類別", "cmpWord_type", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            End Select
            pgrd.DataSource = dbWordGrp.DataView


        Catch ex As Exception
            EL.errLog(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' The id, staff and type columns get width 0 and an empty header. Only the content column gets
    ''' a width and a header in the current language.
    ''' </summary>
    Public Sub fetchCMPWordContent(ByVal pgrd As Windows.Forms.DataGridView, ByVal psStaffID As String)
        Try
            'Data
            dbWordContent = New clsDB(clsSQL.fetchCMPWordContent(psStaffID))

            pgrd.DataSource = Nothing
            'Column 
            clsOther.addColumn(pgrd, "", "cmpWord_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            clsOther.addColumn(pgrd, "", "staff_id", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            clsOther.addColumn(pgrd, "", "cmpWord_type", 0, 0, False, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            Select Case msLang
                Case "tc"
                    clsOther.addColumn(pgrd, "內容", "cmpWord_content", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Case "sc"
                    clsOther.addColumn(pgrd, "内容", "cmpWord_content", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Case "en"
                    clsOther.addColumn(pgrd, "Content", "cmpWord_content", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
                Case Else
                    clsOther.addColumn(pgrd, "內容", "cmpWord_content", 100, 0, True, True, 0, Nothing, DataGridViewContentAlignment.MiddleLeft, Nothing)
            End Select

            pgrd.DataSource = dbWordContent.DataView

        Catch ex As Exception
            EL.errLog(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other public methods, this one has no Try block, so an exception from either call
    ''' reaches the caller. The group holder is handled before the content holder.
    ''' </summary>
    Public Sub reloadCMPWord()
        dbWordGrp.updateDataSet()
        dbWordContent.updateDataSet()
    End Sub

    ''' <summary>
    ''' When the type is not recognised, sFetchTypeFilter returns an empty string. An empty
    ''' RowFilter removes filtering, so the view then shows every word.
    ''' </summary>
    Public Sub filterCMPWord(ByVal psType As String, ByVal pdv As DataView)
        Try
            'filter by type
            pdv.RowFilter = sFetchTypeFilter(psType)
        Catch ex As Exception
            EL.errLog(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' psMode is "ADD", "EDIT" or "DEL". The blank-text check runs first, so even a delete needs a
    ''' non-blank psItem. A mode that is not recognised passes the checks and returns True without
    ''' changing anything.
    ''' </summary>
    Public Function modifyCMPWordContent(ByVal piRowIndex As Integer, ByVal psCMPWordType As String, ByVal psItem As String, ByVal psStaffID As String, ByVal pdv As DataView, ByVal psMode As String) As Boolean
        Dim asSQL1 As String = ""
        Dim db As clsDB

        Try
            If psItem.Trim <> "" Then
                If bEditMode Then
                    ' For example, editing the row whose id is 12 adds " AND cmpWord_id <> 12" to
                    ' the duplicate filter.
                    asSQL1 = " AND cmpWord_id <> " & pdv.Item(piRowIndex).Item("cmpWord_id") & ""
                End If

                If psMode = "DEL" Then
                    ' The delete uses dbWordContent.DataView, not pdv, so piRowIndex must be a
                    ' position in that view.
                    delCMPWordContent(piRowIndex, dbWordContent.DataView)
                    Return True
                End If

                ' The check runs over the whole table, not the filtered view. The same word under
                ' a different type is allowed. Single quotes in the content are doubled for the
                ' expression, so Joe's becomes 'Joe''s'.
                If dbWordContent.DataTable.Select("cmpWord_content = '" & psItem.Trim.Replace("'", "''") & "' AND cmpWord_type = '" & psCMPWordType.Trim & "'" & asSQL1).Length = 0 Then
                    Select Case psMode
                        Case "ADD"
                            db = New DLL_Connection.clsDB("select Max(cmpWord_id) cmpWord_id from cmp_word_frequency")
                            ' The database maximum is passed along with the local table so that
                            ' the new id clears both the stored ids and any rows staged since the
                            ' last save.
                            Return addCMPWordContent(psCMPWordType, psItem, psStaffID, dbWordContent.DataTable, db.DataTable)
                        Case "EDIT"
                            ' editCMPWordContent logs its own errors, so EDIT returns True once
                            ' the duplicate check has passed.
                            editCMPWordContent(piRowIndex, psItem, pdv)
                    End Select
                    Return True
                Else
                    Select Case msLang
                        Case "tc"
                            MsgBox("常用字重複", MsgBoxStyle.Exclamation, "提示")
                        Case "sc"
                            MsgBox("常用字重复", MsgBoxStyle.Exclamation, "提示")
                        Case "en"
                            MsgBox("Duplicated Words", MsgBoxStyle.Exclamation, "Information")
                        Case Else
                            MsgBox("常用字重複", MsgBoxStyle.Exclamation, "提示")
                    End Select
                    Return False
                End If
            Else
                Select Case msLang
                    Case "tc"
                        MsgBox("請輸入常用字", MsgBoxStyle.Exclamation, "提示")
                    Case "sc"
                        MsgBox("请输入常用字", MsgBoxStyle.Exclamation, "提示")
                    Case "en"
                        MsgBox("Please input words", MsgBoxStyle.Exclamation, "Information")
                    Case Else
                        MsgBox("請輸入常用字", MsgBoxStyle.Exclamation, "提示")
                End Select

                Return False
            End If
        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Added rows are inserted, modified rows are updated, and deleted rows are deleted by id, all
    ''' inside the transaction begun here. The first failure shows a message and returns False
    ''' before bCommitTransaction is reached. Nothing in this method accepts the changes on
    ''' dbWordContent's own table.
    ''' </summary>
    Public Function saveCMPWord(ByVal psStaff As String) As Boolean
        Dim rowTarget As Object
        Dim adChanges As Object

        Try
            dbWordContent.beginTransaction(True, "")

            ' GetChanges returns Nothing when there are no pending changes. The empty DataTable
            ' then makes the loop run zero times, and the method goes straight to the commit. IIf
            ' evaluates both of its arguments, so GetChanges is called twice.
            adChanges = IIf(dbWordContent.DataTable.GetChanges Is Nothing, New DataTable, dbWordContent.DataTable.GetChanges)

            For i As Integer = 0 To adChanges.Rows.Count - 1
                rowTarget = adChanges.Rows(i)
                If rowTarget.RowState = DataRowState.Added Then
                    If Not dbWordContent.bExNonQuery(clsSQL.insertCMPWordContent(rowTarget, psStaff), True, "", "tcma") Then
                        Select Case msLang
                            Case "tc"
                                MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            Case "sc"
                                MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                            Case "en"
                                MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                            Case Else
                                MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                        End Select

                        Return False
                    End If
                ElseIf rowTarget.RowState = DataRowState.Modified Then
                    If Not dbWordContent.bExNonQuery(clsSQL.updateCMPWordContent(rowTarget, psStaff), True, "", "tcma") Then
                        Select Case msLang
                            Case "tc"
                                MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            Case "sc"
                                MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                            Case "en"
                                MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                            Case Else
                                MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                        End Select

                        Return False
                    End If
                ElseIf rowTarget.RowState = DataRowState.Deleted Then
                    ' A row in the Deleted state cannot have its fields read. RejectChanges
                    ' restores the row in the copy returned by GetChanges, so its cmpWord_id can
                    ' be read, and dbWordContent's table is left untouched.
                    rowTarget.RejectChanges()
                    If Not dbWordContent.bExNonQuery(clsSQL.deleteCMPWordContent(rowTarget.Item("cmpWord_id").ToString), True, "", "tcma") Then
                        Select Case msLang
                            Case "tc"
                                MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                            Case "sc"
                                MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                            Case "en"
                                MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                            Case Else
                                MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                        End Select
                        Return False
                    End If
                End If
            Next
            adChanges = Nothing

            If dbWordContent.bCommitTransaction(True) Then
                Return True
            Else
                Select Case msLang
                    Case "tc"
                        MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                    Case "sc"
                        MsgBox("储存失败", MsgBoxStyle.Critical, "錯誤")
                    Case "en"
                        MsgBox("Save failed", MsgBoxStyle.Critical, "Error")
                    Case Else
                        MsgBox("儲存失敗", MsgBoxStyle.Critical, "錯誤")
                End Select
                Return False
            End If

        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the content DataSet is checked, so group rows added by fetchCMPWordGrp never count as
    ''' changes.
    ''' </summary>
    Public Function bHasChange() As Boolean
        Try
            Return dbWordContent.DataSet.HasChanges
        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The new id is the larger of the stored maximum plus one and the local maximum plus one. For
    ''' example, if the database maximum is 40 and a staged row already holds 41, the results are 41
    ''' and 42, so the new id is 42. If sMaxItemID fails it returns 0, and CInt then reads that as
    ''' 0.
    ''' </summary>
    Private Function addCMPWordContent(ByVal psCMPWordType As String, ByVal psItem As String, ByVal psStaffID As String, ByVal pdt As DataTable, ByVal pdtFull As DataTable) As Boolean
        Dim dr As DataRow = Nothing

        Try
            dr = pdt.NewRow
            ' Rows added since the last save are not in the database yet, so the id also passes
            ' theirs. A copy of pdt keeps the bound view's filter and sort out of it.
            dr.Item("cmpWord_id") = Math.Max(CInt(sMaxItemID(pdtFull)), CInt(sMaxItemID(pdt.Copy)))
            dr.Item("staff_id") = psStaffID
            dr.Item("cmpWord_type") = psCMPWordType.Trim
            dr.Item("cmpWord_content") = psItem.Trim
            pdt.Rows.Add(dr)

            Return True
        Catch ex As Exception
            EL.errLog(ex, "")
            Return False
        End Try
    End Function

    Private Sub delCMPWordContent(ByVal piRowIndex As Integer, ByVal pdv As DataView)
        Try
            ' Deleting a row that was added since the last save removes it outright, so
            ' saveCMPWord never sees it. Deleting a stored row marks it Deleted, so saveCMPWord
            ' sends it to the database.
            pdv.Delete(piRowIndex)
        Catch ex As Exception
            EL.errLog(ex, "")
        End Try
    End Sub

    Private Sub editCMPWordContent(ByVal piRowIndex As Integer, ByVal psItem As String, ByVal pdv As DataView)
        Try
            pdv.Item(piRowIndex).Item("cmpWord_content") = psItem.Trim
            ' EndEdit commits the DataRowView edit. After that the row is Modified, and
            ' saveCMPWord sends it as an update.
            pdv.Item(piRowIndex).EndEdit()
        Catch ex As Exception
            EL.errLog(ex, "")
        End Try
    End Sub


#End Region

#Region "Function"
    ''' <summary>
    ''' The view is sorted by id in descending order, and the top id plus one is returned as a
    ''' string. For example, ids 3, 7 and 5 give "8". An empty table gives 1, and an error gives 0.
    ''' The Finally block clears the sort so the table's default view is left unsorted.
    ''' </summary>
    Private Function sMaxItemID(ByVal pdt As DataTable) As String
        Dim viewTemp As DataView

        Try
            viewTemp = pdt.DefaultView
            viewTemp.Sort = "cmpWord_id DESC"

            If viewTemp.Count = 0 Then
                Return 1
            Else
                Return viewTemp.Item(0).Item("cmpWord_id") + 1
            End If
        Catch ex As Exception
            EL.errLog(ex, "")
            Return 0
        Finally
            pdt.DefaultView.Sort = ""
        End Try

    End Function

    ''' <summary>
    ''' Any of a group's three spellings returns the same filter, and that filter matches all three.
    ''' For example, "Pulse" gives "cmpWord_type = '脈診' OR cmpWord_type = '脉诊' OR cmpWord_type =
    ''' 'Pulse' ". Any other value returns an empty string.
    ''' </summary>
    Public Function sFetchTypeFilter(ByVal psType As String) As String
        Dim asFilter As String = ""

        Select Case psType
            Case "現病史", "现病史", "Complaint"
                asFilter += "cmpWord_type = '現病史' OR "
                asFilter += "cmpWord_type = '现病史' OR "
                asFilter += "cmpWord_type = 'Complaint' "
            Case "脈診", "脉诊", "Pulse"
                asFilter += "cmpWord_type = '脈診' OR "
                asFilter += "cmpWord_type = '脉诊' OR "
                asFilter += "cmpWord_type = 'Pulse' "
            Case "舌診", "舌诊", "Tongue"
                asFilter += "cmpWord_type = '舌診' OR "
                asFilter += "cmpWord_type = '舌诊' OR "
                asFilter += "cmpWord_type = 'Tongue' "
            Case "病名", "病名", "Diagnosis"
                asFilter += "cmpWord_type = '病名' OR "
                asFilter += "cmpWord_type = '病名' OR "
                asFilter += "cmpWord_type = 'Diagnosis' "
            Case "證型", "证型", "Syndrome"
                asFilter += "cmpWord_type = '證型' OR "
                asFilter += "cmpWord_type = '证型' OR "
                asFilter += "cmpWord_type = 'Syndrome' "
            Case "治則治法", "治则治法", "Treatment"
                asFilter += "cmpWord_type = '治則治法' OR "
                asFilter += "cmpWord_type = '治则治法' OR "
                asFilter += "cmpWord_type = 'Treatment' "
        End Select

        Return asFilter

    End Function
#End Region

End Class
