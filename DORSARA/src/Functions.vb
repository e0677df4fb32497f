#Region " Imports "

Imports System
Imports System.IO.Directory
Imports System.Data
Imports System.Data.SqlClient
Imports System.Management
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging.ImageFormat

#End Region   'Imports

#Region " Class "
Public Class Registration

#Region " Class Level Declarations "

    Dim oFunctions As New Functions
    Dim gMsgCaption As String = "DORSARA"
    Dim wMessage  As String = "This Application has been disabled by Bluefield Software, Inc. for some reason. " _
            + "Email support@bluefield.example to find out why."

#End Region    'Class Level Declarations

#Region " Parameter helpers "

    Private Function NewParm(ByVal aName As String, ByVal aValue As String) As SqlParameter
        Return New SqlParameter(aName, If(aValue, String.Empty))
    End Function

    Private Function RegParms(ByVal aApplId As String, ByVal aComputerCode As String) As SqlParameter()
        Return New SqlParameter() {NewParm("@applId", aApplId), _
                                   NewParm("@computerCode", aComputerCode)}
    End Function

#End Region    'Parameter helpers

#Region " DoRegistration method "

    Public Function DoRegistration(ByVal aConnStr As String, _
                                   ByVal aComputerCode As String, _
                                   ByVal aStateDS As DataSet, _
                                   ByVal aApplId As String, _
                                   ByRef aMessage As String) As Long


        Const wEM_CONNECTED As Integer = 1
        Const wPREV_REGISTERED As Integer = 2
        Const wREGISTER_CLIENT As Integer = 3
        Const wREGISTRATION_CANCELLED As Integer = 4

        Dim oReg As New Registration

        'Check for valid Internet connection and Registration DB connection
        If Not oReg.CheckForInternetConnection(aConnStr) Then
            'No internet connection
            aMessage = "No Internet Connection..Try registration when connected to the internet"
            Return wEM_CONNECTED

        End If

        If oReg.CheckPrevReg(aConnStr, aComputerCode, aApplId) Then
            aMessage = "Already Registered"
            Return wPREV_REGISTERED
        End If

        Dim wRetStr As Boolean = False
        wRetStr = CBool(oReg.RegisterClient(aConnStr, aComputerCode, aApplId, aStateDS))
        If wRetStr Then
            aMessage = "Successfully Registered"
            Return wREGISTER_CLIENT
        Else
            aMessage = "Registration Cancelled"
            Return wREGISTRATION_CANCELLED
        End If


    End Function

#End Region    'DoRegistration method

#Region " RegisterClient method "

    Public Function RegisterClient(ByVal aConnStr As String, _
                                    ByVal aComputerCode As String, _
                                    ByVal aApplId As String, _
                                    ByVal aStateDS As DataSet) As String


        Dim oRegForm As New frmRegistrationNew
        Dim wRet As String = Nothing
        Try
            oRegForm.parmStateDS = aStateDS
            oRegForm.ShowDialog()

        Catch ex As Exception


        End Try

        'Was Registration successful?
        If oRegForm.parmRegisteredSuccessfully Then
            'Yes
            'Update Registration DB with the registration info obtained from frmRegistration form
            Dim wRetStr As Boolean = False
            wRetStr = UpdateRegistrationDB(aConnStr, _
                                          aComputerCode, _
                                          oRegForm.parmFirstName, _
                                          oRegForm.parmLastName, _
                                          oRegForm.parmCity, _
                                          oRegForm.parmState, _
                                          oRegForm.parmEmail, _
                                          aApplId)

            If wRetStr Then
                Return True
            Else
                Return False

            End If

        Else
            'No
            Return False

        End If

    End Function
#End Region    'RegisterClient method

#Region " CheckPrevReg method "

    Public Function CheckPrevReg(ByVal aConnStr As String, _
                                    ByVal aMacAddr As String, _
                                    ByVal aApplId As String) As Boolean

        Dim wRegDS As DataSet
        Dim wRet As Boolean
        Dim wSQL As String = "select * from Registrations where applId=" _
                            & "@applId" & " AND computerCode=" & "@computerCode"

        Dim oSqlClass As New SQLClass2
        wRegDS = Nothing
        oSqlClass.wConnStr = aConnStr

        Try
            wRegDS = oSqlClass.GetDataSet(wSQL, RegParms(aApplId, aMacAddr))

        Catch ex As Exception
            Return False

        End Try


        If wRegDS.Tables(0).Rows.Count = 0 Then
            wRet = False
        Else
            wRet = True

        End If

        Return wRet

    End Function
#End Region    'CheckPrevReg method

#Region " CheckForActivationCode method "

    Public Function CheckForActivationCode(ByVal aConnStr As String, _
                                            ByVal aComputerCode As String, _
                                            ByVal aIV As String, _
                                            ByVal aKey As String, _
                                            ByVal aApplid As String) As String

        Dim wRegDS As DataSet
        Dim wDecrypted As String
        Dim wSQL As String = "select * from registrations where applId=" _
                           & "@applId" & " AND computerCode=" & "@computerCode"

        Dim oSqlClass As New SQLClass2
        Dim oFunctions As New Functions

        oSqlClass.wConnStr = aConnStr

        Try
            wRegDS = oSqlClass.GetDataSet(wSQL, RegParms(aApplid, aComputerCode))

        Catch ex As Exception
            Return Nothing

        End Try

        If IsDBNull(wRegDS.Tables(0).Rows(0).Item("DateActivated")) Then
            Return Nothing
        Else
            oFunctions.parmIV = aIV
            oFunctions.parmKey = aKey
            wDecrypted = oFunctions.EncryptData(aComputerCode)
            Return wDecrypted

        End If

    End Function


#End Region    'CheckForActivationCode method

#Region " CheckForInternetConnection method "
    Public Function CheckForInternetConnection(ByVal aConnStr) As Boolean
        Dim wSQL As String = "select * from Applications where applId=4"
        Dim wTestDS As DataSet = Nothing
        Dim oSqlClass As New SQLClass2

        Try
            oSqlClass.wConnStr = aConnStr
            wTestDS = oSqlClass.GetDataSet(wSQL)
        Catch ex As Exception
            'Problem with the Internet connection
            Return False

        End Try
        Return True

    End Function

#End Region        'CheckForInternetConnection method

#Region " CheckForApplicationDeActivated method "
    Public Function CheckForApplicationDeActivated(aConnStr As String, _
                                                   aComputerCode As String, _
                                                   aApplId As String, _
                                                   ByRef aMessage As String) As Boolean
        Dim wSQL As String = "select * from registrations where applId=" _
                             & "@applId" & " AND computerCode=" & "@computerCode"
        Dim wApplDS As DataSet
        Dim oSqlClass As New SQLClass2
        Dim oFunctions As New Functions
        oSqlClass.wConnStr = aConnStr

        Try
            wApplDS = oSqlClass.GetDataSet(wSQL, RegParms(aApplId, aComputerCode))

        Catch ex As Exception
            Return True

        End Try

        If wApplDS.Tables(0).Rows(0).Item("ComputerCodeActive") = "Active" Then
            Return True
        Else
            aMessage = wMessage
            Return False
        End If

    End Function
#End Region    'CheckForApplicationDeActivated method

#Region " CheckForApplicationDeActivatedLocal method "
    Public Function CheckForApplicationDeActivatedLocal(aData As String, _
                                           aIV As String, _
                                           aKey As String, _
                                           ByRef wMsg As String) As Boolean
        Dim wRet As String

        Try
            oFunctions.parmIV = aIV
            oFunctions.parmKey = aKey
            wRet = oFunctions.DecryptData(aData)
            If wRet = "Y" Then
                Return True
            End If

        Catch ex As Exception

        End Try
        wMsg = wMessage
        Return False

    End Function
#End Region    'CheckForApplicationDeActivatedLocal method


#Region " UpdateRegistrationDB method "

    Public Function UpdateRegistrationDB(ByVal aConnStr As String, _
                                         ByVal aComputerCode As String, _
                                         ByVal aFirstName As String, _
                                         ByVal aLastName As String, _
                                         ByVal aCity As String, _
                                         ByVal aState As String, _
                                         ByVal aEmail As String, _
                                         ByVal aApplId As String) As Boolean

        Dim oSqlClass As SQLClass2
        Dim wSQL As String
        Dim wIns As Integer

        wSQL = "insert into Registrations "
        oSqlClass = New SQLClass2
        oSqlClass.wConnStr = aConnStr

        'Insert new code record
        wSQL += "(applId,computerCode,firstName,lastName,city,state,email) "
        wSQL += "Values("
        wSQL += "@applId,"
        wSQL += "@computerCode,"
        wSQL += "@firstName,"
        wSQL += "@lastName,"
        wSQL += "@city,"
        wSQL += "@state,"
        wSQL += "@email)"

        oSqlClass.ExecuteNonQueryReturnNbrRecords(wSQL, _
                                                  New SqlParameter() {NewParm("@applId", aApplId), _
                                                                      NewParm("@computerCode", aComputerCode), _
                                                                      NewParm("@firstName", aFirstName), _
                                                                      NewParm("@lastName", aLastName), _
                                                                      NewParm("@city", aCity), _
                                                                      NewParm("@state", aState), _
                                                                      NewParm("@email", aEmail)}, _
                                                  wIns)
        If wIns = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region    'UpdateRegistrationDB method

#Region " ReadStatesDS method "

    Public Function ReadStatesDS(aConnStr As String, aPath As String) As DataSet
        Dim wSQL As String = "select id,code from state order by code"
        Dim wErrMsg As String = Nothing
        Dim oSQLCLass As New SQLClass
        oSQLCLass.wConnStr = aConnStr
        Dim wRetDS As DataSet
        Try
            wRetDS = oSQLCLass.GetDataSet(wSQL)

        Catch ex As Exception
            oFunctions.ProcessExceptionAndLog(ex, wErrMsg, aPath)
            Return Nothing

        End Try
        If wRetDS.Tables.Count = 0 Then
            MessageBox.Show("No State Table in Database", gMsgCaption)
            Return Nothing
        End If

        Return wRetDS

    End Function
#End Region     'ReadStatesDS method

#Region " ChangeEmailAddress method "

    Public Function ChangeEmailAddress(aConnStr As String, _
                                       aComputerCode As String, _
                                       aPath As String, _
                                       aApplId As String) As String

        Dim wSQL As String = "select email from Registrations where "
        Dim wWhere As String
        Dim wRetDS As DataSet
        Dim oSqlClass2 As New SQLClass2
        Dim oReg As New Registration
        Dim wNbrRecs As Integer
        wWhere = "applId=" & "@applId" & " AND computerCode=" & "@computerCode"
        Dim wMsg As String = Nothing
        Dim wErrMsg As String

        'Check for valid Internet connection and Registration DB connection
        If Not oReg.CheckForInternetConnection(aConnStr) Then
            'No internet connection
            wMsg = "No Internet Connect at this time...Try again when connected to the Internet."
            Return wMsg

        End If

        wSQL += wWhere
        oSqlClass2.wConnStr = aConnStr

        'Get the email address
        Try
            wRetDS = oSqlClass2.GetDataSet(wSQL, RegParms(aApplId, aComputerCode))
        Catch ex As Exception

            oFunctions.ProcessExceptionAndLog(ex, wErrMsg, aPath)
            Return wErrMsg

        End Try

        'Has the computer been registered yet?
        If wRetDS.Tables(0).Rows.Count = 0 Then
            'No
            wMsg = "You have not Registered yet...Please register and make a donation."
            Return wMsg
        End If

        'Yes
        Dim oChangeEmailForm As New frmRegEmail

        oChangeEmailForm.parmOldEmailAddr = wRetDS.Tables(0).Rows(0).Item("email")

        oChangeEmailForm.ShowDialog()

        'Did the user cancel?
        If oChangeEmailForm.parmCancel Then
            'The user cancelled
            wMsg = Nothing
            Return wMsg
        End If

        'The user updated the email address field on the registration form
        'Is there a valid email address?
        If oChangeEmailForm.parmNewEmailAddr.Length = 0 Then
            'No
            wMsg = "New Email Address is missing"
            Return wMsg
        End If

        'Yes
        wSQL = "update Registrations set email=" & "@email" & " where " & wWhere
        Try
            oSqlClass2.ExecuteNonQueryReturnNbrRecords(wSQL, _
                                                       New SqlParameter() {NewParm("@email", oChangeEmailForm.parmNewEmailAddr), _
                                                                           NewParm("@applId", aApplId), _
                                                                           NewParm("@computerCode", aComputerCode)}, _
                                                       wNbrRecs)

        Catch ex As Exception

            oFunctions.ProcessExceptionAndLog(ex, wErrMsg, aPath)
            Return wErrMsg

        End Try
        'Did the update work?
        If wNbrRecs = 1 Then
            'Yes
            wMsg = "Update successful"

        Else
            wMsg = "Update registration Email Failed for some unknown reason"
            oFunctions.ProcessErrorAndLog(aPath, wMsg)

        End If
        Return wMsg

    End Function

#End Region    'ChangeEmailAddress method

End Class
#End Region          'Class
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
#Region " Class "
Public Class Functions

    'Base64 text of the AES initialization vector and key that EncryptData and DecryptData use
    Public parmIV As String
    Public parmKey As String

#Region " EncryptData method "

    Public Function EncryptData(ByVal aText As String) As String
        Dim wBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(aText)
        Using wAes As Aes = Aes.Create(), _
              wTransform As ICryptoTransform = wAes.CreateEncryptor(Convert.FromBase64String(parmKey), Convert.FromBase64String(parmIV))
            Return Convert.ToBase64String(wTransform.TransformFinalBlock(wBytes, 0, wBytes.Length))
        End Using
    End Function

#End Region    'EncryptData method

#Region " DecryptData method "

    Public Function DecryptData(ByVal aData As String) As String
        Dim wBytes() As Byte = Convert.FromBase64String(aData)
        Using wAes As Aes = Aes.Create(), _
              wTransform As ICryptoTransform = wAes.CreateDecryptor(Convert.FromBase64String(parmKey), Convert.FromBase64String(parmIV))
            Return System.Text.Encoding.UTF8.GetString(wTransform.TransformFinalBlock(wBytes, 0, wBytes.Length))
        End Using
    End Function

#End Region    'DecryptData method

#Region " Logging methods "

    Public Sub ProcessExceptionAndLog(ByVal aEx As Exception, ByRef aMessage As String, ByVal aPath As String)
        aMessage = aEx.Message
        ProcessErrorAndLog(aPath, aMessage)
    End Sub

    'Appends the message, with the date and time, as a line to the log file at aPath
    Public Sub ProcessErrorAndLog(ByVal aPath As String, ByVal aMessage As String)
        System.IO.File.AppendAllText(aPath, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & aMessage & vbNewLine)
    End Sub

#End Region    'Logging methods

End Class
#End Region   'Class
