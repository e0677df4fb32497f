#Region " Class "
Public Class SQLClass

    'User should initialize this variable when a connection needs to be made to another database
    Public wConnStr As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=c:\data\access.accdb;Persist Security Info=False;"

#Region " Class Level Declarations "

    'Used with a Transaction
    Private tConn As System.Data.OleDb.OleDbConnection
    Private tTran As System.Data.OleDb.OleDbTransaction
    Private tCmd As System.Data.OleDb.OleDbCommand
    Private tTranStarted As Boolean = False
#End Region  'Class Level Declarations

#Region " GetDataSet method "

    Public Function GetDataSet(ByVal sql As String) As DataSet
        'Create Data Transfer Objects
        'Use Connection to define your Database
        Dim wConn As New System.Data.OleDb.OleDbConnection(wConnStr)
        'Data Adapter fills the Data Set
        Dim wDA As New System.Data.OleDb.OleDbDataAdapter(sql, wConn)
        'Command builder takes the place of the Insert, Update and Delete commands
        Dim wCB As New System.Data.OleDb.OleDbCommandBuilder(wDA)

        Dim wDS As New DataSet

        wDA.Fill(wDS, "Table1")

        wConn.Close()
        wConn = Nothing

        'Return the Data set
        Return wDS

    End Function
#End Region     'GetDataSet method


#Region " UpdateDataTable method "

    Public Function UpdateDataTable(ByVal aDS As DataSet, _
                                ByVal aTableName As String) As String

        Dim wSQL(0) As String

        Dim wErrorStr As String = Nothing
        Dim wRecAffected As Integer

        Try

            Dim wConn As New System.Data.OleDb.OleDbConnection(wConnStr)
            'Data Adapter fills the Data Set
            wSQL(0) = "select * from " & aTableName
            Dim wDA As New System.Data.OleDb.OleDbDataAdapter(wSQL(0), wConn)
            'Command builder takes the place of the Insert, Update and Delete commands
            Dim wCB As New System.Data.OleDb.OleDbCommandBuilder(wDA)

            wRecAffected = wDA.Update(aDS.Tables(0))
            If aDS.Tables(0).HasErrors Then
                'Example of Error checking
                wErrorStr = GetDataTableErrors(aDS.Tables(0))
            End If

            Return wErrorStr
        Catch ex As Exception
            Throw New DSException(ex.Message, wSQL, 0, ex)
        End Try

    End Function

#End Region   'UpdateTable method

#Region " GetDataTableErrors method "

    Public Function GetDataTableErrors(ByVal aDT As DataTable) As String

        Dim wDataRows() As DataRow
        Dim i As Integer

        Dim wDataCol As DataColumn
        Dim wErrorStr As String = Nothing
        Dim wInStr As Integer

        'Find out column that caused problem
        wDataRows = aDT.GetErrors()

        For i = 0 To wDataRows.GetUpperBound(0)
            For Each wDataCol In aDT.Columns
                wInStr = InStr(wDataCol.ColumnName, "id")
                If wInStr > 0 OrElse wDataRows(i).GetColumnError(wDataCol) <> "" Then
                    wErrorStr += wDataCol.ColumnName + ".." + wDataRows(i).GetColumnError(wDataCol) _
                            + vbNewLine
                End If

            Next
            wErrorStr += wDataRows(i).RowError + vbNewLine + "****************************************"
        Next
        Return wErrorStr
    End Function

#End Region   'GetDataTableErrors method

#Region " ExecuteNonQueryReturnNbrRecords method "

    ''' <summary>User calls this Sub to Update the database using a single SQL statement
    ''' The nbr records inserted, updated or deleted is returned in the second parameter</summary>
    ''' <param name="aSQL">Required.  Holds a SQL Stmt to execute</param>
    ''' <param name="aNbrRecords">Required.  Holds the records added, updated or deleted count</param>
    ''' <remarks>Not used with a Transaction</remarks>
    Public Sub ExecuteNonQueryReturnNbrRecords(ByVal aSQL As String, _
                                               ByRef aNbrRecords As Integer)
        Dim wSQL(0) As String
        wSQL(0) = aSQL
        Dim wConn As New System.Data.OleDb.OleDbConnection(wConnStr)
        Dim wCmd As New System.Data.OleDb.OleDbCommand(aSQL, wConn)

        Try

            wCmd.Connection.Open()
            aNbrRecords = wCmd.ExecuteNonQuery
            wCmd.Connection.Close()

        Catch ex As Exception
            wCmd.Connection.Close()
            Throw New DSException(ex.Message, wSQL, 0, ex)
        End Try

    End Sub

#End Region   'ExecuteNonQueryReturnNbrRecords method

#Region " TransactionStart method "

    Public Sub TransactionStart()
        tConn = New System.Data.OleDb.OleDbConnection(wConnStr)
        tCmd = New System.Data.OleDb.OleDbCommand
        tConn.Open()
        tTran = tConn.BeginTransaction
        tCmd.Connection = tConn
        tCmd.Transaction = tTran
        tTranStarted = True

    End Sub
#End Region  'TransactionStart method

#Region " TransactionExecuteNonQuery method "

    Public Function TransactionExecuteNonQuery(ByVal aSQL() As String)

        Dim wRtnVal As Integer
        Dim i As Integer

        For i = 0 To aSQL.Length - 1
            tCmd.CommandText = aSQL(i)
            Try
                wRtnVal = tCmd.ExecuteNonQuery

            Catch ex As Exception
                Throw New DSException(ex.Message, aSQL, i, ex)
            End Try
        Next

        Return wRtnVal

    End Function
#End Region 'TransactionExecuteNonQuery method

#Region " TransactionGetDataReader method "

    Public Function TransactionGetDataReader(ByVal aSQL As String) As System.Data.OleDb.OleDbDataReader
        tCmd.CommandText = aSQL
        Dim tRdr As System.Data.OleDb.OleDbDataReader

        tRdr = tCmd.ExecuteReader()
        Return tRdr

    End Function

#End Region  'TransactionGetDataReader method

#Region " TransactionCommit method "

    Public Sub TransactionCommit()
        tTran.Commit()
        tTranStarted = False

    End Sub

#End Region  'TransactionCommit method

#Region " TransactionRollBack method "

    Public Sub TransactionRollBack()

        tTran.Rollback()

    End Sub
#End Region  'TransactionRollBack method

#Region " TransactionClose method "

    Public Sub TransactionClose()

        tCmd.Connection.Close()
        'Return the memory
        tCmd = Nothing
        tConn.Close()
        'Return the memory
        tTran = Nothing
        tConn = Nothing

    End Sub
#End Region  'TransactionClose method

End Class
#End Region   'Class
