''' <summary>
''' Holds the web sync URL, upgrade URL and environment label for a server. getPath picks one of
''' three fixed URL sets from the local GFTSERVER setting. InitPoSConnector creates an empty
''' instance only to call getPath, then copies the returned values into shared variables.
''' </summary>
Public Class serverinfo
    Dim _serverName As String
    Dim _env As String
    Dim _websyncURL As String
    Dim _upgradeURL As String

    ''' <summary>
    ''' The URL templates keep ##CUSTID## or ##PROD## tokens for callers to replace; IsInternetOn
    ''' swaps ##PROD## for the product name.
    ''' </summary>
    Const cp_qa_upgradeURL As String = "http://##CUSTID##.qa-portal.example"
    Const cp_qa_websyncURL As String = "http://##PROD##-upload.qa-portal.example"


    '######### New Server  #########
    Const cp_live_upgradeURL As String = "https://##CUSTID##.live-portal.example"
    Const cp_live_websyncURL As String = "https://##PROD##-upload.live-portal.example"
    Const cp_preprod_upgradeURL As String = "http://##CUSTID##.preprod-portal.example"
    Const cp_preprod_websyncURL As String = "http://##PROD##-upload.preprod-portal.example"

    Sub New()

    End Sub

    Sub New(websyncURL As String, upgradeURL As String, env As String)
        _env = env
        _websyncURL = websyncURL
        _upgradeURL = upgradeURL
    End Sub


    Public Property serverName As String
        Get
            Return _serverName
        End Get
        Set(value As String)
            _serverName = value
        End Set
    End Property

    Public Property env As String
        Get
            Return _env
        End Get
        Set(value As String)
            _env = value
        End Set
    End Property

    Public Property websyncURL As String
        Get
            Return _websyncURL
        End Get
        Set(value As String)
            _websyncURL = value
        End Set
    End Property

    Public Property upgradeURL As String
        Get
            Return _upgradeURL
        End Get
        Set(value As String)
            _upgradeURL = value
        End Set
    End Property

    ''' <summary>
    ''' getPath ignores this instance's fields and returns a new instance. The setting is
    ''' upper-cased before matching, so labtest.host becomes LABTEST.HOST and selects the QA set.
    ''' The checks run in order, and any unmatched value falls back to the live set.
    ''' </summary>
    Function getPath() As serverinfo
        Dim _serverinfo As serverinfo
        Dim globalServerPath As String = ""
        Try
            globalServerPath = getLocalData("GFTSERVER", "LOCAL").ToString().ToUpper()
            If globalServerPath.Contains("LABTEST") Or globalServerPath.Contains("SAMTEST") Then
                _serverinfo = New serverinfo(cp_qa_websyncURL, cp_qa_upgradeURL, "cp_qa")
            ElseIf globalServerPath.Contains("SAM.PORTAL.EXAMPLE") Then
                _serverinfo = New serverinfo(cp_live_websyncURL, cp_live_upgradeURL, "cp_live")
            ElseIf globalServerPath.Contains("SAM-PREPROD.PORTAL") Then
                ' Preprod URLs carry the env label cp_qa.
                _serverinfo = New serverinfo(cp_preprod_websyncURL, cp_preprod_upgradeURL, "cp_qa")
            Else
                _serverinfo = New serverinfo(cp_live_websyncURL, cp_live_upgradeURL, "cp_live")
            End If

        Finally
            ' There is no Catch, so an error while reading the setting propagates to the caller.
            globalServerPath = vbNullString
        End Try

        Return _serverinfo
    End Function


End Class
