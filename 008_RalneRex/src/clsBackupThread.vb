' Runs a backup statement against the master database and reports the outcome to the main form.
' The constructor binds two delegates to FrmMain's StatusUpdate and ErrorNotifier and creates the
' connection and its command. Callers set Query before starting BackGroundWorker. Results go back
' through Control.Invoke, so the form's handlers run on its UI thread while the worker waits for
' them.
Imports System.Data.SqlClient


Public Class ClsBackupThread

    Private SQLCONN As SqlConnection
    Private sqldataadap As SqlDataAdapter
    Private sqlcmd As SqlCommand
    Private commandtimeout As Integer
    Private backupQuery As String
    Private m_ThreadIndex As Integer
    Private m_Args As Object()
    Private m_MainWindow As Form
    Private m_NotifyMainWindow As NotifyMainWindow
    Private m_ErrorNotifier As ErrorNotifier
    Private IsFinished As Boolean
    Private BackupDBName As String
    Private FileName As String
    Private Delegate Sub NotifyMainWindow(ByVal ThreadIndex As Integer, ByVal Status As Integer)
    Private Delegate Sub ErrorNotifier(ByVal cmd As String, ByVal msg As String, ByVal no As Integer, ByVal dontDisableTriggers As Boolean)

    ''' <summary>
    ''' One thread's backup on its own master connection; it reports to the main form's StatusUpdate
    ''' and ErrorNotifier.
    ''' </summary>
    Public Sub New(ByVal ThreadIndex As Integer, ByVal MainWindow As Form)
        ' The Form argument must be a FrmMain. Any other form fails this conversion before any
        ' field is set.
        Dim main As FrmMain = MainWindow
        m_ThreadIndex = ThreadIndex
        m_MainWindow = MainWindow
        m_NotifyMainWindow = AddressOf main.StatusUpdate
        m_ErrorNotifier = AddressOf main.ErrorNotifier
        SQLCONN = New SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
        sqlcmd = SQLCONN.CreateCommand()
    End Sub

    ''' <summary>
    ''' Set to True after the statement succeeds and to False after a non-SQL failure. A
    ''' SqlException leaves it unchanged.
    ''' </summary>
    Public Property status() As Boolean
        Get
            Return IsFinished
        End Get
        Set(ByVal value As Boolean)
            IsFinished = value
        End Set
    End Property

    Public Property DBFileName() As String
        Get
            Return FileName
        End Get
        Set(ByVal value As String)
            FileName = value
        End Set
    End Property

    Public Property Query() As String
        Get
            Return backupQuery
        End Get
        Set(ByVal value As String)
            backupQuery = value
        End Set
    End Property

    Public Property command_timeout() As Integer
        Get
            Return commandtimeout
        End Get
        Set(ByVal value As Integer)
            commandtimeout = value
        End Set
    End Property

    Public Property DbName() As String
        Get
            Return BackupDBName
        End Get
        Set(ByVal value As String)
            BackupDBName = value
        End Set
    End Property

    Sub BackGroundWorker()
        Static cnt As Integer = 0
        Try

            If (SQLCONN.State <> ConnectionState.Open) Then
                SQLCONN.Open()
            End If

            ' A timeout of 0 lets the backup run with no time limit instead of the default command
            ' timeout.
            sqlcmd.CommandTimeout = 0
            sqlcmd.CommandText = Query
            sqlcmd.ExecuteNonQuery()

            ' The two arguments match NotifyMainWindow's signature: the thread index, then status
            ' code 1 for success.
            ReDim m_Args(1)
            m_Args(0) = m_ThreadIndex
            m_Args(1) = 1
            status = True
            m_MainWindow.Invoke(m_NotifyMainWindow, m_Args)
            SQLCONN.Close()
        Catch ex As SqlException
            ' When handleSqlException returns True, the error is reported with dontDisableTriggers
            ' set to True and RaiseFBon is pushed five minutes past now. Otherwise the same report
            ' goes out with False.
            If handleSqlException(ex, 0) Then
                ReDim m_Args(3)
                m_Args(0) = ex.Message & vbNewLine & "thread index: " & m_ThreadIndex
                m_Args(1) = ex.Message
                m_Args(2) = ex.Number
                m_Args(3) = True
                RaiseFBon = Now.AddMinutes(5)
                m_MainWindow.Invoke(m_ErrorNotifier, m_Args)
            Else
                ReDim m_Args(3)
                m_Args(0) = ex.Message & vbNewLine & "thread index: " & m_ThreadIndex
                m_Args(1) = ex.Message
                m_Args(2) = ex.Number
                m_Args(3) = False
                m_MainWindow.Invoke(m_ErrorNotifier, m_Args)
            End If
        Catch ex As Exception
            WriteLog("thread ind:" & m_ThreadIndex & "    count:" & cnt, False, "ADB.log")
            status = False
            ReDim m_Args(3)
            m_Args(0) = ex.Message & vbNewLine & "thread index: " & m_ThreadIndex
            m_Args(1) = ex.Message
            m_Args(2) = 0
            m_Args(3) = False
            m_MainWindow.Invoke(m_ErrorNotifier, m_Args)
        Finally
            If SQLCONN IsNot Nothing Then
                SQLCONN.Close()
            End If
        End Try
    End Sub

End Class
