''' <summary>
''' Holds application-wide shared state (connection, product and database names, company, division
''' and location ids, currency defaults, voucher numbers) and creates the late-bound accounts
''' object. CreateAccObject picks a class by PRODUCT_NAME and objAP.pAPP_CompileType, then hands it
''' the decrypted main database setting, so PRODUCT_NAME must be set before calling it.
''' </summary>
Module ModVariable

    Public AccountsDLL As Object
    Public SQLCONN As classConnection
    Public PRODUCT_NAME As String
    Public dbname As String
    Public INSTANCE As String
    Public tablename As String
    Public sheetName As String
    Public APimport As String
    ''' <summary>
    ''' Evaluated once when the module initializes, giving the running executable's folder.
    ''' </summary>
    Public STR_MYAPP_PATH As String = My.Application.Info.DirectoryPath
    Public AcType As Integer
    Public companyId As Integer
    Public divisionID As Integer
    Public LocationId As Integer

    Public strLogin As String
    Public sDateSpliter As String = "'"
    Public ExcelPath As String = ""
    Public Transporter_LedgerAmt As Double = 0.0
    Public AddnPayableLedgercode As Integer = 0
    Public SupplierNetAmt As Double = 0.0
    Public InvoiceAmount As Double = 0.0
    Public Exp_Currency_Value As Integer = 1
    Public Base_Currency_Value As Integer = 1
    Public Instrument_id As Integer = 0
    Public Base_Currency_ID As Integer = 1
    Public iscreentype As Integer = 1
    Public iPurType As Integer = 1

    Public counterName As String
    Public Vno As Integer
    Public Editvno As Integer

    Public DTPmrcdt As Date = Now.Date
    Public txtmrcno As String
    Public TxtPurSeqNo As String


    Public Sub CreateAccObject()

        ' Cleared first so that a product code other than the three below leaves Nothing rather
        ' than a previously created object.
        AccountsDLL = Nothing

        If PRODUCT_NAME = "RPOS7" Then
            AccountsDLL = CreateObject("AccountsRetail" & objAP.pAPP_CompileType & ".clsSOLBENIAAccounts")
        ElseIf PRODUCT_NAME = "RPOS6" Then
            AccountsDLL = CreateObject("AccountsFNB" & objAP.pAPP_CompileType & ".clsSOLBENIAAccounts")
        ElseIf PRODUCT_NAME = "DE" Then
            AccountsDLL = CreateObject("AccountsDIST" & objAP.pAPP_CompileType & ".clsSOLBENIAAccounts")
        End If


        ' Late-bound call: reads the MainDB value from local data, decrypts it, and passes the
        ' result to the new object.
        AccountsDLL.tracdbconnection(ModEncrypt.fndecript(getLocalData("MainDB", "LOCAL"), "YOUR_DECRYPTION_KEY"))

    End Sub

End Module
