Imports System.Threading
Imports System.Windows.Forms
Imports MySqlConnector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Empties the database before each test and seeds the look-up tables; runs SQL for checks.
''' </summary>
Public MustInherit Class DbTest

    Protected Sub New()
        ' Children before parents, so the foreign keys allow each delete.
        For Each sTable As String In {"cmp_word_frequency", "personal_setting", "dict_set", "function_info", "pres_method", "cmp_acupoint_detail", "cmp_acupoint", "cmp_acupoint_group",
                                      "cmp_Formula_detail", "cmp_Formula", "cmp_Formula_group", "acup_main", "acup_group", "current_stock", "herb", "herb_brand"}
            ' Deletes every row while keeping the tables, so each test starts from the same seeded
            ' state below.
            Exec("DELETE FROM " & sTable)
        Next
        ' The doubled quote in 'Nong''s' is SQL's escape for one apostrophe; the last column is 1
        ' only for 農本方.
        Exec("INSERT INTO herb_brand VALUES (1, '農本方', '农本方', 'Nong''s', 1), (2, '仁和', '仁和', 'Renhe', 0)")
        ' H3's name is stored as 阿'膠 with an apostrophe, so the lookups are tested with a quote in
        ' their data.
        Exec("INSERT INTO herb VALUES ('H1', '當歸', '当归', 'Radix Angelicae Sinensis', 'Danggui', 1, 1, '克'), " &
             "('H2', '甘草', '甘草', 'Radix Glycyrrhizae', 'Gancao', 2, 0, '錢'), ('H3', '阿''膠', '阿胶', 'Colla Corii Asini', 'Ejiao', 1, 1, '克')")
        ' H3 gets no stock row, so only H1 and H2 have a stock figure.
        Exec("INSERT INTO current_stock VALUES ('H1', 120.5), ('H2', 8)")
        Exec("INSERT INTO pres_method VALUES (1, 2, '後下', '后下', 'Add later'), (2, 1, '先煎', '先煎', 'Decoct first')")
        Exec("INSERT INTO dict_set VALUES (1, 'frequency', 'TDS')")
        Exec("INSERT INTO function_info VALUES (1, 'Personal Setting')")
        Exec("INSERT INTO acup_group VALUES (1, '手太陰肺經', '手太阴肺经', 'Lung'), (2, '足陽明胃經', '足阳明胃经', 'Stomach')")
        Exec("INSERT INTO acup_main VALUES (11, 1, '中府', '中府', 'LU1', 'ZF', 4), (12, 1, '尺澤', '尺泽', 'LU5', 'CZ', 4), " &
             "(13, 1, '太淵', '太渊', 'LU9', 'TY', 4), (21, 2, '足三里', '足三里', 'ST36', 'ZSL', 7)")
    End Sub

    Protected Shared Sub Exec(ByVal psSQL As String, ParamArray pValues() As Object)
        ' Every call opens its own connection from the TCMA_CONNECTION environment variable and
        ' closes it on return, so no state is shared between statements.
        Using conn As New MySqlConnection(Environment.GetEnvironmentVariable("TCMA_CONNECTION"))
            conn.Open()
            Using cmd As New MySqlCommand(psSQL, conn)
                For i As Integer = 0 To pValues.Length - 1
                    ' Values are bound by position as @p0, @p1 and so on, so the SQL must name its
                    ' parameters in that pattern.
                    cmd.Parameters.AddWithValue("@p" & i, pValues(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The rows of a query, each row's values joined by "|".
    ''' </summary>
    Protected Shared Function Rows(ByVal psSQL As String) As List(Of String)
        Dim lst As New List(Of String)
        Using conn As New MySqlConnection(Environment.GetEnvironmentVariable("TCMA_CONNECTION"))
            conn.Open()
            Using rd As MySqlDataReader = New MySqlCommand(psSQL, conn).ExecuteReader()
                While rd.Read()
                    Dim values(rd.FieldCount - 1) As Object
                    rd.GetValues(values)
                    ' String.Join calls ToString on each value, so a decimal column comes back as
                    ' shown in the assertions, for example "7.50".
                    lst.Add(String.Join("|", values))
                End While
            End Using
        End Using
        Return lst
    End Function

    ''' <summary>
    ''' A grid as the front end has it: bound, with rows added only through the classes.
    ''' </summary>
    Protected Shared Function NewGrid() As DataGridView
        ' A grid not placed on a form needs its own BindingContext before it creates rows from a
        ' DataSource; AllowUserToAddRows False keeps the blank new-row line out of Rows.Count.
        Return New DataGridView With {.AllowUserToAddRows = False, .BindingContext = New BindingContext}
    End Function

    Protected Shared Function GridValues(ByVal pgrd As DataGridView, ByVal psField As String) As List(Of String)
        ' Returns the cell texts of one column in grid row order, as the grid currently shows
        ' them.
        Return pgrd.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(psField).Value.ToString())).ToList()
    End Function

    ''' <summary>
    ''' Runs pCall while a background thread closes the message box it shows; returns the result
    ''' and the box's caption in psCaption (Nothing when no box came up).
    ''' </summary>
    Protected Shared Function WithMessage(Of T)(ByVal pCall As Func(Of T), ByRef psCaption As String) As T
        Dim sCaption As String = Nothing
        ' The closer runs on a second thread because pCall blocks the test thread until its
        ' message box is closed.
        Dim closer As New Thread(Sub()
                                     Dim deadline As Date = Now.AddSeconds(5)
                                     ' Polls every 50 ms for up to 5 seconds until a form exists
                                     ' and has a window handle.
                                     While Now < deadline AndAlso (Application.OpenForms.Count = 0 OrElse Not Application.OpenForms(0).IsHandleCreated)
                                         Thread.Sleep(50)
                                     End While
                                     ' If no box appeared before the deadline, the thread ends and
                                     ' the caption stays Nothing.
                                     If Application.OpenForms.Count = 0 Then Return
                                     ' The pause gives the box time to finish showing before it is
                                     ' closed.
                                     Thread.Sleep(200)
                                     Dim frm As Form = Application.OpenForms(0)
                                     ' Invoke runs the read and the close on the thread that owns
                                     ' the box, which lets pCall's blocked call return.
                                     frm.Invoke(Sub()
                                                    sCaption = frm.Text
                                                    frm.Close()
                                                End Sub)
                                 End Sub)
        closer.Start()
        Dim result As T = pCall()
        ' Waiting for the closer ensures sCaption has been written before it is copied to
        ' psCaption.
        closer.Join()
        psCaption = sCaption
        Return result
    End Function

End Class

Public Module TestRows
    ''' <summary>
    ''' Adds a row to pdt from field/value pairs and returns it.
    ''' </summary>
    Public Function AddRow(ByVal pdt As DataTable, ParamArray pValues() As Object) As DataRow
        Dim row As DataRow = pdt.NewRow()
        ' Pairs are read two at a time, so six values set three fields at i = 0, 2 and 4; an odd
        ' trailing value is ignored.
        For i As Integer = 0 To pValues.Length - 2 Step 2
            row(pValues(i)) = pValues(i + 1)
        Next
        ' Adding the row marks it Added in the table, which is how the save methods see it as new.
        pdt.Rows.Add(row)
        Return row
    End Function

    Public Function FindRow(ByVal pdt As DataTable, ByVal psField As String, ByVal pValue As String) As DataRow
        ' The value is wrapped in single quotes in a DataTable filter expression; the first match
        ' is returned, and an error is raised when nothing matches.
        Return pdt.Select(psField & " = '" & pValue & "'")(0)
    End Function
End Module
