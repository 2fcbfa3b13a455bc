' Loads the databases flagged for sync from CONNECT_DB_LIST into clsdblist objects. The
' constructor opens a connection to the database named by the local DBNAME setting. getdblist
' reads every row with IS_SYNC = 1, appends it to dbList and records the name of the row typed as
' base in basedbName.
Imports System.Data.OleDb
Imports log4net

Public Class dblistDataLayer
    Public ProductName As String
    Dim _dbList As List(Of clsdblist)

    Public Property dbList As List(Of clsdblist)
        Get
            Return _dbList
        End Get
        Set(ByVal value As List(Of clsdblist))
            _dbList = value
        End Set
    End Property


    Dim objCn As classConnection

    ''' <summary>
    ''' Errors are logged and swallowed, so the object can exist without a connection or list, and
    ''' getdblist would then fail.
    ''' </summary>
    Public Sub New(ByVal pname As String)
        Try
            ProductName = pname
            Call initializeConnectionObject(ProductName)
            Dim dbname As String = getLocalData("DBNAME", "LOCAL")
            objCn = New classConnection(dbname)
            dbList = New List(Of clsdblist)
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "CreateAccObject", True)
        End Try

    End Sub
    Private _basedbName As String
    Public Property basedbName As String
        Get
            Return _basedbName
        End Get
        Set(ByVal value As String)
            _basedbName = value
        End Set
    End Property
    Public Function getdblist() As List(Of clsdblist)

        Dim dtdblist As DataTable = New DataTable()
        dtdblist = objCn.GetDataTable("SELECT * FROM CONNECT_DB_LIST WHERE IS_SYNC = 1", Nothing)

        ' Rows are appended to the existing dbList, so calling getdblist twice returns each row
        ' twice. Null text columns become empty strings, but a null LOCALDBRES makes
        ' Convert.ToInt16 throw.
        For Each dr As DataRow In dtdblist.Rows
            Dim objdblist As clsdblist = New clsdblist()
            objdblist.Id = dr("tsid").ToString()
            objdblist.DBName = dr("db_name").ToString()
            objdblist.DBType = dr("db_type").ToString()
            objdblist.Is_Dynamic = dr("is_dynamic").ToString()
            objdblist.Is_Sync = dr("is_sync").ToString()
            objdblist.timestamp = dr("timestamp").ToString()
            objdblist.localdbres = Convert.ToInt16(dr("LOCALDBRES"))
            dbList.Add(objdblist)
            ' The type match ignores case, and if several rows are base, the last one read wins.
            If dr("db_type").ToString().ToLower() = "base" Then
                basedbName = dr("db_name").ToString()
            End If
        Next
        Return dbList
    End Function
End Class

Public Class clsdblist

    Public Property Id As String
    Public Property DBName As String
    Public Property DBType As String
    Public Property Is_Dynamic As String
    Public Property Is_Sync As String
    Public Property timestamp As String
    Public Property localdbres As Int16
End Class
