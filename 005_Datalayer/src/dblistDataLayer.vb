' Loads the rows of the CONNECT_DB_LIST table into a list of dblist records and remembers which
' row names the base database. The constructor must run first: it prepares application settings
' for the product name, initializes the connection, reads the local DBNAME setting, opens a
' classConnection on it, and creates the empty list that getdblist fills. If any of those steps
' throws, the error is only logged, so objCn or dbList may remain Nothing.
Imports System.Data.SqlClient

Public Class dblistDataLayer

    Public ProductName As String
    Public Property dbList As List(Of dblist)
    Dim objCn As classConnection


    Public Sub New(ByVal pname As String)
        Try
            ProductName = pname

            modApplicationPropertyInit_dotNet.InitApplicationPrep(ProductName)

            initializeConnectionObject(ProductName)
            Dim DBname As String
            DBname = getLocalData("DBNAME", "LOCAL")
            objCn = New classConnection(DBname)
            dbList = New List(Of dblist)

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "CreateAccObject", True)
        End Try

    End Sub
    ''' <summary>
    ''' Stays Nothing until getdblist meets a row whose db_type is base.
    ''' </summary>
    Private _basedbName As String
    Public Property basedbName() As String
        Get
            Return _basedbName
        End Get
        Set(ByVal value As String)
            _basedbName = value
        End Set
    End Property
    ''' <summary>
    ''' Each call appends to the same dbList field, so a second call returns every row twice.
    ''' basedbName ends as the db_name of the last base row read, and keeps its old value when no
    ''' row is base.
    ''' </summary>
    Public Function getdblist() As List(Of dblist)

        Dim dt As New DataTable

        dt = objCn.GetDataTable("SELECT * FROM CONNECT_DB_LIST", Nothing)
        For Each DR As DataRow In dt.Rows

            Dim d As New dblist
            ' DBNull.ToString gives an empty string, so null text columns become "" here.
            d.Id = DR("tsid").ToString
            d.DBName = DR("db_name").ToString
            d.DBType = DR("db_type").ToString
            d.Is_Dynamic = DR("is_dynamic").ToString
            d.Is_Sync = DR("is_sync").ToString
            d.timestamp = DR("timestamp").ToString
            ' CInt throws on a null DB_SET, unlike the text columns above.
            d.dbset = CInt(DR("DB_SET"))
            dbList.Add(d)

            ' Lowercasing lets "Base" or "BASE" match as well.
            If DR("db_type").ToString.ToLower = "base" Then
                basedbName = DR("db_name").ToString
            End If
        Next


        Return dbList

    End Function

End Class

Public Class dblist

    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(ByVal value As String)
            _Id = value
        End Set
    End Property
    Private _Id As String

    Public Property DBName() As String
        Get
            Return _DBName
        End Get
        Set(ByVal value As String)
            _DBName = value
        End Set
    End Property
    Private _DBName As String

    Public Property DBType() As String
        Get
            Return _DBType
        End Get
        Set(ByVal value As String)
            _DBType = value
        End Set
    End Property
    Private _DBType As String


    ''' <summary>
    ''' Is_Dynamic and Is_Sync keep the column text as it is and are not turned into Boolean values.
    ''' </summary>
    Public Property Is_Dynamic() As String
        Get
            Return _Is_Dynamic
        End Get
        Set(ByVal value As String)
            _Is_Dynamic = value
        End Set
    End Property
    Private _Is_Dynamic As String

    Public Property Is_Sync() As String
        Get
            Return _Is_Sync
        End Get
        Set(ByVal value As String)
            _Is_Sync = value
        End Set
    End Property
    Private _Is_Sync As String

    Public Property timestamp() As String
        Get
            Return _timestamp
        End Get
        Set(ByVal value As String)
            _timestamp = value
        End Set
    End Property
    Private _timestamp As String

    Public Property dbset() As Integer
        Get
            Return _dbset
        End Get
        Set(ByVal value As Integer)
            _dbset = value
        End Set
    End Property
    Private _dbset As Integer

End Class
