''' <summary>
''' Exercises SQLClass2 against a fresh database seeded with a 51-row state table, with "AK" sorting
''' first and "TX" at id 44. Reads go through GetDataSet, GetDataSet2, GetCount and GetNewID, and
''' writes go through ExecuteNonQueryReturnNbrRecords and UpdateDataTable. The transaction calls are
''' used in the order TransactionStart, execute, then TransactionCommit or TransactionRollBack, then
''' TransactionClose. Failing SQL raises DSException, which carries the statement list, the failing
''' index and the SqlException.
''' </summary>
Public Class SQLClass2Tests

    Private ReadOnly mSql As New SQLClass2 With {.wConnStr = NewDatabase()}

    <Fact>
    Public Sub GetDataSetReadsRowsWithAndWithoutParameters()
        Dim states As DataTable = mSql.GetDataSet("select id,code from state order by code").Tables(0)
        Assert.Equal(51, states.Rows.Count)
        Assert.Equal({"AK", "AL"}, {states.Rows(0)("code"), states.Rows(1)("code")})
        ' The id column comes back as Long, which is why the lookups below compare against 44L.
        Assert.Equal(GetType(Long), states.Columns("id").DataType)
        Dim tx As DataSet = mSql.GetDataSet("select code from state where id=@id", {New SqlClient.SqlParameter("@id", 44)})
        Assert.Equal("TX", tx.Tables(0).Rows(0)(0))
        Dim named As DataSet = mSql.GetDataSet2("select * from state where code='TX'")
        Assert.Equal(44L, named.Tables("state").Rows(0)("id"))
        ' GetDataSet2 names its table "state" here too, even though the only column is aliased.
        Assert.Equal(51, mSql.GetDataSet2("select code as fromCode from state").Tables("state").Rows.Count)
    End Sub

    <Fact>
    Public Sub GetCountAndGetNewIDReadTheFirstValue()
        Assert.Equal(51, mSql.GetCount("select count(*) from state"))
        ' The highest id is 51, so max(id)+1 gives 52.
        Assert.Equal(52, mSql.GetNewID("select max(id)+1 from state"))
    End Sub

    <Fact>
    Public Sub ExecuteNonQueryCountsChangedRowsAndBadSqlRaisesDSException()
        Dim count As Integer
        ' Ids 1 to 3 match, so the reported count is 3.
        mSql.ExecuteNonQueryReturnNbrRecords("update state set code=lower(code) where id <= 3", count)
        Assert.Equal(3, count)
        mSql.ExecuteNonQueryReturnNbrRecords("delete from state where code=@code", {New SqlClient.SqlParameter("@code", "TX")}, count)
        Assert.Equal(1, count)
        Dim ex As DSException = Assert.Throws(Of DSException)(Sub() mSql.ExecuteNonQueryReturnNbrRecords("update nosuchtable set x=1", count))
        ' Statements indexed by Index gives back the SQL text that failed.
        Assert.Equal("update nosuchtable set x=1", ex.Statements(ex.Index))
        Assert.IsType(Of SqlClient.SqlException)(ex.InnerException)
    End Sub

    <Fact>
    Public Sub UpdateDataTableWritesChangedAddedAndDeletedRows()
        Dim registration As New Registration
        For Each code As String In {"PC-1", "PC-2"}
            registration.UpdateRegistrationDB(mSql.wConnStr, code, "Ann", "Lee", "Austin", "TX", "ann@example.com", "4")
        Next
        Dim ds As DataSet = mSql.GetDataSet("select * from Registrations order by computerCode")
        ds.Tables(0).Rows(0)("email") = "ann@new.example"
        ds.Tables(0).Rows(1).Delete()
        ' Values are positional in the column order of select * from Registrations, starting with
        ' applId 4.
        ds.Tables(0).Rows.Add(4, "PC-3", "Bob", "Ray", "Dallas", "TX", "bob@example.com")
        ' Nothing means that the update, delete and insert were all written without errors.
        Assert.Null(mSql.UpdateDataTable(ds, "Registrations"))

        Dim rows = mSql.GetDataSet("select computerCode, email from Registrations order by computerCode").Tables(0).Rows
        ' PC-2 was deleted, PC-1 kept its new email and PC-3 was added.
        Assert.Equal({"PC-1 ann@new.example", "PC-3 bob@example.com"}, rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)))
    End Sub

    <Fact>
    Public Sub GetDataTableErrorsListsColumnAndRowErrors()
        Dim states As DataTable = mSql.GetDataSet("select id,code from state").Tables(0)
        states.Rows(0).SetColumnError("id", "duplicate id")
        states.Rows(0).SetColumnError("code", "too long")
        Dim errors As String = mSql.GetDataTableErrors(states)
        ' Each column error appears as the column name, two dots, then the message.
        Assert.Contains("id..duplicate id", errors)
        Assert.Contains("code..too long", errors)
        states.Rows(1).RowError = "row rejected"
        Assert.Contains("row rejected", mSql.GetDataTableErrors(states))
    End Sub

    <Fact>
    Public Sub TransactionsCommitOrRollBackTheirStatements()
        mSql.TransactionStart()
        mSql.TransactionExecuteNonQuery({"insert into state (id, code) values (100, 'AA')", "insert into state (id, code) values (101, 'BB')"})
        ' The reader runs inside the open transaction, so it sees the two uncommitted inserts. The
        ' Using block closes it before TransactionCommit, because SQL Server rejects a new command
        ' on a connection while a reader is still open unless multiple active result sets are
        ' enabled.
        Using reader As SqlClient.SqlDataReader = mSql.TransactionGetDataReader("select count(*) from state where id >= 100")
            reader.Read()
            Assert.Equal(2L, reader.GetInt64(0))
        End Using
        mSql.TransactionCommit()
        mSql.TransactionClose()
        Assert.Equal(2, mSql.GetCount("select count(*) from state where id >= 100"))

        mSql.TransactionStart()
        mSql.TransactionExecuteNonQuery({"insert into state (id, code) values (102, 'CC')"})
        ' Index 1 is the second array entry, so the delete at index 0 has already run inside the
        ' transaction.
        Dim ex As DSException = Assert.Throws(Of DSException)(Sub() mSql.TransactionExecuteNonQuery({"delete from state where id = 100", "insert into nosuchtable values (1)"}))
        Assert.Equal(1, ex.Index)
        Assert.Equal("insert into nosuchtable values (1)", ex.Statements(ex.Index))
        ' Rolling back undoes the insert of id 102 and the delete of id 100, so ids 100 and 101
        ' remain and the count is still 2.
        mSql.TransactionRollBack()
        mSql.TransactionClose()
        Assert.Equal(2, mSql.GetCount("select count(*) from state where id >= 100"))
    End Sub

End Class
