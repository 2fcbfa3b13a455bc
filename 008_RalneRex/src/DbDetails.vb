''' <summary>
''' Holds one database's name, file path, backup age and restore status as strings, with each value
''' read and written through an untyped property.
''' </summary>
Friend Class DbDetails
    Private DbName As String
    Private DbPath As String
    Private TimeDiff As String
    Private RestoreStatus As String
    ''' <summary>
    ''' The parameters and properties have no declared type, so values arrive as Object and become
    ''' String when stored in the fields.
    ''' </summary>
    Public Sub New(ByVal name, ByVal AgeofFile, ByVal Filepath)
        DataBase = name
        Status = ""
        Backup_Taken = AgeofFile
        ' VB ignores case, so "path" here sets the Path property.
        path = Filepath
    End Sub
    Public Property DataBase()
        Get
            Return DbName
        End Get
        Set(ByVal value)
            DbName = value
        End Set
    End Property
    Public Property Status()
        Get
            Return RestoreStatus
        End Get

        Set(ByVal value)
            RestoreStatus = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor fills this from AgeofFile.
    ''' </summary>
    Public Property Backup_Taken()
        Get
            Return TimeDiff
        End Get

        Set(ByVal value)
            TimeDiff = value
        End Set
    End Property
    Public Property Path()
        Get
            Return DbPath
        End Get
        Set(ByVal value)
            DbPath = value
        End Set
    End Property
End Class
