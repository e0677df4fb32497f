#Region " Imports "
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
#End Region
#Region "Class SQLClass2 "
Public Class SQLClass2

#Region " Class Level Declarations "

    'User should initialize this variable when a connection needs to be made to another database
    Public wConnStr As String = "Data Source=dbhost.example;Initial Catalog=renvobex_test;Integrated Security=True"

    'Used with a Transaction
    Private tConn As SqlConnection
    Private tTran As SqlTransaction
    Private tCmd As SqlCommand
    Private tTranStarted As Boolean = False
#End Region  'Class Level Declarations

#Region " GetDataSet method "

    Public Function GetDataSet(ByVal sql As String) As DataSet
        'Create Data Transfer Objects
        'Use Connection to define your Database
        Dim wConn As New SqlConnection(wConnStr)
        'Data Adapter fills the Data Set
        Dim wDA As New SqlDataAdapter(sql, wConn)
        'Command builder takes the place of the Insert, Update and Delete commands
        Dim wCB As New SqlCommandBuilder(wDA)

        Dim wDS As New DataSet

        wDA.Fill(wDS, "Table1")

        wConn.Close()
        wConn = Nothing

        'Return the Data set
        Return wDS

    End Function

    Public Function GetDataSet(ByVal sql As String, ByVal aParms() As SqlParameter) As DataSet
        'Use Connection to define your Database
        Dim wConn As New SqlConnection(wConnStr)
        'Data Adapter fills the Data Set
        Dim wDA As New SqlDataAdapter(sql, wConn)
        wDA.SelectCommand.Parameters.AddRange(aParms)

        Dim wDS As New DataSet

        wDA.Fill(wDS, "Table1")

        wConn.Close()
        wConn = Nothing

        'Return the Data set
        Return wDS

    End Function
#End Region     'GetDataSet method

#Region " GetDataSet2 method "

    Public Function GetDataSet2(ByVal sql As String) As DataSet
        'Create Data Transfer Objects
        'Use Connection to define your Database
        Dim wConn As New SqlConnection(wConnStr)
        'Data Adapter fills the Data Set
        Dim wDA As New SqlDataAdapter(sql, wConn)
        'Command builder takes the place of the Insert, Update and Delete commands
        Dim wCB As New SqlCommandBuilder(wDA)

        Dim wDS As New DataSet
        Dim wTableName As String = Text.RegularExpressions.Regex.Match(sql, "(?i)\bfrom\s+(\S+)").Groups(1).Value

        wDA.Fill(wDS, wTableName)

        wConn.Close()
        wConn = Nothing

        'Return the Data set
        Return wDS

    End Function
#End Region     'GetDataSet2 method

#Region " GetNewID method "

    Public Function GetNewID(ByVal aSql As String) As Integer
        'Create Data Transfer Objects
        'Use Connection to define your Database
        Dim wConn As New SqlConnection(wConnStr)
        'Data Adapter fills the Data Set
        Dim wDA As New SqlDataAdapter(aSql, wConn)
        'Command builder takes the place of the Insert, Update and Delete commands
        Dim wCB As New SqlCommandBuilder(wDA)

        Dim wDS As New DataSet

        wDA.Fill(wDS, "Table1")

        Dim wID As Integer
        wID = wDS.Tables(0).Rows(0)(0)
        wConn.Close()
        wConn = Nothing

        'Return the new id
        Return wID

    End Function
#End Region     'GetNewID method


#Region " GetCount method "

    Public Function GetCount(ByVal aSql As String) As Integer
        'Create Data Transfer Objects
        'Use Connection to define your Database
        Dim wConn As New SqlConnection(wConnStr)
        'Data Adapter fills the Data Set
        Dim wDA As New SqlDataAdapter(aSql, wConn)
        'Command builder takes the place of the Insert, Update and Delete commands
        Dim wCB As New SqlCommandBuilder(wDA)

        Dim wDS As New DataSet

        wDA.Fill(wDS, "Table1")

        Dim wCount As Integer
        wCount = wDS.Tables(0).Rows(0)(0)
        wConn.Close()
        wConn = Nothing

        'Return the count
        Return wCount

    End Function
#End Region     'GetCount method

#Region " UpdateDataTable method "

    Public Function UpdateDataTable(ByVal aDS As DataSet, _
                                ByVal aTableName As String) As String

        Dim wSQL(0) As String

        Dim wErrorStr As String = Nothing
        Dim wRecAffected As Integer

        Try

            Dim wConn As New SqlConnection(wConnStr)
            'Data Adapter fills the Data Set
            wSQL(0) = "select * from " & aTableName
            Dim wDA As New SqlDataAdapter(wSQL(0), wConn)
            'Command builder takes the place of the Insert, Update and Delete commands
            Dim wCB As New SqlCommandBuilder(wDA)

            wRecAffected = wDA.Update(aDS.Tables(0))
            If aDS.Tables(0).HasErrors Then
                'Example of Error checking
                wErrorStr = GetDataTableErrors(aDS.Tables(0))
            End If
            wConn.Close()
            wConn = Nothing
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
    ''' The nbr records inserted, updated or deleted is returned in the last parameter</summary>
    ''' <param name="aSQL">Required.  Holds a SQL Stmt to execute</param>
    ''' <param name="aNbrRecords">Required.  Holds the records added, updated or deleted count</param>
    ''' <remarks>Not used with a Transaction</remarks>
    Public Sub ExecuteNonQueryReturnNbrRecords(ByVal aSQL As String, _
                                               ByRef aNbrRecords As Integer)
        Dim wSQL(0) As String
        wSQL(0) = aSQL
        Dim wConn As New SqlConnection(wConnStr)
        Dim wCmd As New SqlCommand(aSQL, wConn)

        Try

            wCmd.Connection.Open()
            aNbrRecords = wCmd.ExecuteNonQuery
            wCmd.Connection.Close()

        Catch ex As Exception
            wCmd.Connection.Close()
            Throw New DSException(ex.Message, wSQL, 0, ex)
        End Try


    End Sub

    Public Sub ExecuteNonQueryReturnNbrRecords(ByVal aSQL As String, _
                                               ByVal aParms() As SqlParameter, _
                                               ByRef aNbrRecords As Integer)
        Dim wSQL(0) As String
        wSQL(0) = aSQL
        Dim wConn As New SqlConnection(wConnStr)
        Dim wCmd As New SqlCommand(aSQL, wConn)
        wCmd.Parameters.AddRange(aParms)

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
        tConn = New SqlConnection(wConnStr)
        tCmd = New SqlCommand
        tConn.Open()
        tTran = tConn.BeginTransaction
        tCmd.Connection = tConn
        tCmd.Transaction = tTran
        tTranStarted = True

    End Sub
#End Region  'TransactionStart method

#Region " TransactionExecuteNonQuery method "

    Public Sub TransactionExecuteNonQuery(ByVal aSQL() As String)

        Dim i, wNbrRecs As Integer
        For i = 0 To aSQL.Length - 1

            tCmd.CommandText = aSQL(i)
            Try
                wNbrRecs = tCmd.ExecuteNonQuery
            Catch ex As Exception
                Throw New DSException(ex.Message, aSQL, i, ex)
            End Try

        Next
    End Sub
#End Region 'TransactionExecuteNonQuery method

#Region " TransactionGetDataReader method "

    Public Function TransactionGetDataReader(ByVal aSQL As String) As SqlDataReader
        tCmd.CommandText = aSQL
        Dim tRdr As SqlDataReader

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
