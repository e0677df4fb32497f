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
''' <summary>
''' Registers a computer for an application and answers licence checks, all keyed on one row of the
''' Registrations table found by applId and computerCode. DoRegistration runs three checks in order:
''' it tests that the database can be reached, looks for an existing row, and then calls
''' RegisterClient. RegisterClient shows frmRegistrationNew and passes the fields the user typed to
''' UpdateRegistrationDB, which inserts them. ChangeEmailAddress follows the same pattern with
''' frmRegEmail and an update statement. Queries go through SQLClass2 with parameters from RegParms
''' and NewParm, and ReadStatesDS goes through the OLE DB SQLClass. The class-level oFunctions keeps
''' whatever IV and key CheckForApplicationDeActivatedLocal last set on it.
''' </summary>
Public Class Registration

#Region " Class Level Declarations "

    ''' <summary>
    ''' Used by ReadStatesDS, ChangeEmailAddress and CheckForApplicationDeActivatedLocal.
    ''' CheckForActivationCode and CheckForApplicationDeActivated declare their own local Functions,
    ''' so their IV and key never reach this instance.
    ''' </summary>
    Dim oFunctions As New Functions
    Dim gMsgCaption As String = "DORSARA"
    ''' <summary>
    ''' Handed back through the ByRef message argument whenever a deactivation check returns False.
    ''' </summary>
    Dim wMessage  As String = "This Application has been disabled by Bluefield Software, Inc. for some reason. " _
            + "Email support@bluefield.example to find out why."

#End Region    'Class Level Declarations

#Region " Parameter helpers "

    ''' <summary>
    ''' A Nothing argument is sent as an empty string rather than leaving the parameter without a
    ''' value, which SqlClient would reject as not supplied.
    ''' </summary>
    Private Function NewParm(ByVal aName As String, ByVal aValue As String) As SqlParameter
        Return New SqlParameter(aName, If(aValue, String.Empty))
    End Function

    Private Function RegParms(ByVal aApplId As String, ByVal aComputerCode As String) As SqlParameter()
        Return New SqlParameter() {NewParm("@applId", aApplId), _
                                   NewParm("@computerCode", aComputerCode)}
    End Function

#End Region    'Parameter helpers

#Region " DoRegistration method "

    ''' <summary>
    ''' Returns 1 to 4 and always sets aMessage. For example, if a matching row already exists, the
    ''' result is 2 with "Already Registered", and the form is never shown.
    ''' </summary>
    Public Function DoRegistration(ByVal aConnStr As String, _
                                   ByVal aComputerCode As String, _
                                   ByVal aStateDS As DataSet, _
                                   ByVal aApplId As String, _
                                   ByRef aMessage As String) As Long


        Const wNOT_CONNECTED As Integer = 1
        Const wPREV_REGISTERED As Integer = 2
        Const wREGISTER_CLIENT As Integer = 3
        Const wREGISTRATION_CANCELLED As Integer = 4

        ' A separate instance runs the helper calls. None of them reads the class-level fields, so
        ' the result is the same as calling them on Me.
        Dim oReg As New Registration

        'Check for valid Internet connection and Registration DB connection
        If Not oReg.CheckForInternetConnection(aConnStr) Then
            'No internet connection
            aMessage = "No Internet Connection..Try registration when connected to the internet"
            Return wNOT_CONNECTED

        End If

        ' CheckPrevReg returns False when its query throws, so a lookup error here still goes on
        ' to the registration form.
        If oReg.CheckPrevReg(aConnStr, aComputerCode, aApplId) Then
            aMessage = "Already Registered"
            Return wPREV_REGISTERED
        End If

        Dim wRegistered As Boolean = False
        ' RegisterClient returns a Boolean converted to a String, so True becomes "True", CBool
        ' turns it back into True, and the result is 3.
        wRegistered = CBool(oReg.RegisterClient(aConnStr, aComputerCode, aApplId, aStateDS))
        If wRegistered Then
            aMessage = "Successfully Registered"
            Return wREGISTER_CLIENT
        Else
            aMessage = "Registration Cancelled"
            Return wREGISTRATION_CANCELLED
        End If


    End Function

#End Region    'DoRegistration method

#Region " RegisterClient method "

    ''' <summary>
    ''' The result is "True" only when the user completed the form and the insert reported at least
    ''' one row. Otherwise it is "False". An exception from UpdateRegistrationDB is not caught here
    ''' and reaches the caller.
    ''' </summary>
    Public Function RegisterClient(ByVal aConnStr As String, _
                                    ByVal aComputerCode As String, _
                                    ByVal aApplId As String, _
                                    ByVal aStateDS As DataSet) As String


        Dim oRegForm As New frmRegistrationNew
        Try
            ' parmStateDS may be Nothing, as the example host passes when the states query fails.
            ' The form then shows an empty state list.
            oRegForm.parmStateDS = aStateDS
            oRegForm.ShowDialog()

        Catch ex As Exception


        End Try

        'Was Registration successful?
        If oRegForm.parmRegisteredSuccessfully Then
            'Yes
            'Update Registration DB with the registration info obtained from frmRegistration form
            Dim wUpdated As Boolean = False
            ' Runs only after the form reported success. By then every field is non-empty and all
            ' but the state are trimmed.
            wUpdated = UpdateRegistrationDB(aConnStr, _
                                          aComputerCode, _
                                          oRegForm.parmFirstName, _
                                          oRegForm.parmLastName, _
                                          oRegForm.parmCity, _
                                          oRegForm.parmState, _
                                          oRegForm.parmEmail, _
                                          aApplId)

            If wUpdated Then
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

    ''' <summary>
    ''' aMacAddr is matched against computerCode. Any number of matching rows, one or several, gives
    ''' True.
    ''' </summary>
    Public Function CheckPrevReg(ByVal aConnStr As String, _
                                    ByVal aMacAddr As String, _
                                    ByVal aApplId As String) As Boolean

        Dim wRegDS As DataSet
        Dim wRet As Boolean
        Dim wSQL As String = "select * from Registrations where applId=@applId AND computerCode=@computerCode"

        Dim oSqlClass As New SQLClass2
        wRegDS = Nothing
        oSqlClass.wConnStr = aConnStr

        Try
            wRegDS = oSqlClass.GetDataSet(wSQL, RegParms(aApplId, aMacAddr))

        Catch ex As Exception
            ' A failed query counts as "not registered" rather than being raised.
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

    ''' <summary>
    ''' Returns Nothing when the query fails or DateActivated is DBNull. Otherwise it returns
    ''' aComputerCode encrypted with the given IV and key. At least one row must match, because
    ''' Rows(0) on an empty table raises an exception to the caller; the example host catches it in
    ''' Report.
    ''' </summary>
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
        ' A local instance, so the IV and key set below do not change the class-level oFunctions.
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
            ' The value returned is the output of EncryptData, despite the variable name.
            wDecrypted = oFunctions.EncryptData(aComputerCode)
            Return wDecrypted

        End If

    End Function


#End Region    'CheckForActivationCode method

#Region " CheckForInternetConnection method "
    ''' <summary>
    ''' aConnStr has no declared type, so it arrives as Object. The query's rows are ignored: any
    ''' completed query means connected, and any exception, whether from a bad connection string,
    ''' the network or a missing table, returns False.
    ''' </summary>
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
    ''' <summary>
    ''' Returns True when ComputerCodeActive equals "Active", and also when the query throws. Any
    ''' other value returns False and sets aMessage. aMessage is left untouched on True.
    ''' </summary>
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

        ' Only the first matching row is read. As in CheckForActivationCode, a missing row raises
        ' an exception.
        If wApplDS.Tables(0).Rows(0).Item("ComputerCodeActive") = "Active" Then
            Return True
        Else
            aMessage = wMessage
            Return False
        End If

    End Function
#End Region    'CheckForApplicationDeActivated method

#Region " CheckForApplicationDeActivatedLocal method "
    ''' <summary>
    ''' Decrypts aData with the class-level oFunctions. Only a plaintext of exactly "Y" returns
    ''' True. Any other text (for example "N"), or an exception from decryption, returns False with
    ''' wMsg set.
    ''' </summary>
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

    ''' <summary>
    ''' Inserts one registration row and returns True when the reported count is non-zero.
    ''' Exceptions from SQLClass2 are not caught.
    ''' </summary>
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

        ' SqlClient binds parameters by name, so their order in the array does not have to follow
        ' the column list.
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

    ''' <summary>
    ''' Reads the state list through OLE DB. On an exception it logs through oFunctions to aPath and
    ''' returns Nothing.
    ''' </summary>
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
        ' A table with no rows passes this test. Only a result holding no table at all shows the
        ' message box.
        If wRetDS.Tables.Count = 0 Then
            MessageBox.Show("No State Table in Database", gMsgCaption)
            Return Nothing
        End If

        Return wRetDS

    End Function
#End Region     'ReadStatesDS method

#Region " ChangeEmailAddress method "

    ''' <summary>
    ''' Returns a message for the user, or Nothing when they cancelled the form. The order is:
    ''' connectivity check, read the current e-mail address, show frmRegEmail, validate the input,
    ''' update the row. Query errors are logged to aPath, and whatever wErrMsg holds afterwards is
    ''' returned.
    ''' </summary>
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
        wWhere = "applId=@applId AND computerCode=@computerCode"
        Dim wMsg As String = Nothing
        Dim wErrMsg As String

        'Check for valid Internet connection and Registration DB connection
        If Not oReg.CheckForInternetConnection(aConnStr) Then
            'No internet connection
            wMsg = "No Internet Connect at this time...Try again when connected to the Internet."
            Return wMsg

        End If

        ' wWhere is reused in the update below, so both statements select the same row with the
        ' same parameter names.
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

        ' Shows the first matching row's address as the current one.
        oChangeEmailForm.parmOldEmailAddr = wRetDS.Tables(0).Rows(0).Item("email")

        oChangeEmailForm.ShowDialog()

        'Did the user cancel?
        If oChangeEmailForm.parmCancel Then
            'The user cancelled
            wMsg = Nothing
            ' Nothing is kept apart from every message string so the caller can tell a cancel from
            ' a result. The example host prints "(Nothing: cancelled)" for it.
            Return wMsg
        End If

        'The user updated the email address field on the registration form
        'Is there a valid email address?
        If oChangeEmailForm.parmNewEmailAddr.Length = 0 Then
            'No
            wMsg = "New Email Address is missing"
            ' frmRegEmail trims what was typed, so an entry of only spaces counts as missing.
            Return wMsg
        End If

        'Yes
        wSQL = "update Registrations set email=@email where " & wWhere
        Try
            ' The new address goes in as a parameter, and wNbrRecs receives the number of rows
            ' changed.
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
            ' Any count other than 1 is treated as a failure and logged. For example, two rows for
            ' the same applId and computerCode give 2, which reports failure even though both rows
            ' were updated.
            wMsg = "Update registration Email Failed for some unknown reason"
            oFunctions.ProcessErrorAndLog(aPath, wMsg)

        End If
        Return wMsg

    End Function

#End Region    'ChangeEmailAddress method

End Class
#End Region          'Class
