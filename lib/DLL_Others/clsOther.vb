Imports System.Windows.Forms

Public Class clsOther

    ''' <summary>
    ''' Adds one column bound to psField, found by the same name. piType 0 is a text box column and
    ''' 3 a combo box column listing psItems. piWrap 1 wraps the cell text.
    ''' </summary>
    Public Sub addColumn(ByVal pgrd As DataGridView, ByVal psHeader As String, ByVal psField As String, ByVal piWidth As Integer, ByVal piType As Integer, ByVal pbVisible As Boolean, ByVal pbReadOnly As Boolean, ByVal piWrap As Integer, ByVal psFormat As String, ByVal piAlignment As DataGridViewContentAlignment, ByVal psItems As String())
        Dim col As DataGridViewColumn

        If piType = 3 Then
            col = New DataGridViewComboBoxColumn
            If psItems IsNot Nothing Then CType(col, DataGridViewComboBoxColumn).Items.AddRange(psItems)
        Else
            col = New DataGridViewTextBoxColumn
        End If

        pgrd.AutoGenerateColumns = False
        col.Name = psField
        col.DataPropertyName = psField
        col.HeaderText = psHeader
        If piWidth >= col.MinimumWidth Then col.Width = piWidth
        col.Visible = pbVisible
        col.ReadOnly = pbReadOnly
        If psFormat IsNot Nothing Then col.DefaultCellStyle.Format = psFormat
        col.DefaultCellStyle.Alignment = piAlignment
        If piWrap = 1 Then col.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        pgrd.Columns.Add(col)
    End Sub

End Class
