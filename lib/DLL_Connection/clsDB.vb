Imports MySqlConnector

''' <summary>
''' Runs queries and statements on the clinic database. The connection string is read from the
''' environment variable TCMA_CONNECTION, which the calling program sets.
''' </summary>
Public Class clsDB
    Dim EL As New DLL_Error_Log.clsErrorLog
    Dim mCmd As MySqlCommand
    Dim mConn As MySqlConnection
    Dim mTrans As MySqlTransaction

    Public ReadOnly Property DataSet As New DataSet

    Public ReadOnly Property DataTable As DataTable
        Get
            Return DataSet.Tables(0)
        End Get
    End Property

    Public ReadOnly Property DataView As DataView
        Get
            Return DataTable.DefaultView
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal psSQL As String)
        Me.New(New MySqlCommand(psSQL))
    End Sub

    Public Sub New(ByVal pCmd As MySqlCommand)
        mCmd = pCmd
        DataSet.Tables.Add(New DataTable)
        updateDataSet()
    End Sub

    Private Shared Function NewConnection() As MySqlConnection
        Dim conn As New MySqlConnection(Environment.GetEnvironmentVariable("TCMA_CONNECTION"))
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Runs the query again into the same DataTable, so bound views stay valid.
    ''' </summary>
    Public Sub updateDataSet()
        Using conn As MySqlConnection = NewConnection()
            mCmd.Connection = conn
            DataTable.Clear()
            Using da As New MySqlDataAdapter(mCmd)
                da.Fill(DataTable)
            End Using
            mCmd.Connection = Nothing
        End Using
    End Sub

    ''' <summary>
    ''' Returns psColumn of the first row as text, or "" when there is no row or it is NULL.
    ''' </summary>
    Public Function sExReader(ByVal pCmd As MySqlCommand, ByVal psColumn As String) As String
        Using conn As MySqlConnection = NewConnection()
            pCmd.Connection = conn
            Using rd As MySqlDataReader = pCmd.ExecuteReader()
                If rd.Read() AndAlso Not rd.IsDBNull(rd.GetOrdinal(psColumn)) Then Return rd(psColumn).ToString()
            End Using
        End Using
        Return ""
    End Function

    Public Sub beginTransaction(ByVal pbTransaction As Boolean, ByVal psDatabase As String)
        mConn = NewConnection()
        If psDatabase <> "" Then mConn.ChangeDatabase(psDatabase)
        If pbTransaction Then mTrans = mConn.BeginTransaction()
    End Sub

    ''' <summary>
    ''' Runs pCmd, inside the open transaction when pbTransaction is True. A failed statement is
    ''' logged with psErrDesc, rolls the transaction back and gives False.
    ''' </summary>
    Public Function bExNonQuery(ByVal pCmd As MySqlCommand, ByVal pbTransaction As Boolean, ByVal psErrDesc As String, ByVal psDatabase As String) As Boolean
        Try
            If mConn Is Nothing Then beginTransaction(pbTransaction, psDatabase)
            pCmd.Connection = mConn
            If pbTransaction Then pCmd.Transaction = mTrans
            pCmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            EL.errLog(ex, psErrDesc)
            CloseConnection(True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Commits the open transaction; when the commit fails it is rolled back and False returned.
    ''' </summary>
    Public Function bCommitTransaction(ByVal pbClose As Boolean) As Boolean
        Try
            mTrans.Commit()
            mTrans = Nothing
            If pbClose Then CloseConnection(False)
            Return True
        Catch ex As Exception
            EL.errLog(ex, "")
            CloseConnection(True)
            Return False
        End Try
    End Function

    Private Sub CloseConnection(ByVal pbRollback As Boolean)
        Try
            If pbRollback AndAlso mTrans IsNot Nothing Then mTrans.Rollback()
        Catch ex As Exception
            EL.errLog(ex, "")
        End Try
        mTrans = Nothing
        If mConn IsNot Nothing Then mConn.Dispose()
        mConn = Nothing
    End Sub

End Class
