''' <summary>
''' The source database's tables (columns only; the table's schema name is kept in
''' ExtendedProperties("schema")) and the relations drawn between them. custom_relations maps the
''' name of each relation that is not an inner join to its join keyword, e.g. "LEFT JOIN".
''' </summary>
Public Class OleDbSchema
    Inherits DataSet

    Public custom_relations As New Dictionary(Of String, String)

    ''' <summary>"Order Id" gives "[Order Id]"; a name already in brackets is returned as it is.</summary>
    Public Shared Function BracketName(name As String) As String
        If name.StartsWith("[") AndAlso name.EndsWith("]") Then Return name
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>"[dbo].[Orders]", or "[Orders]" when the table has no schema name.</summary>
    Public Shared Function GetFullTableName(dt As DataTable) As String
        Dim schema As String = TryCast(dt.ExtendedProperties("schema"), String)
        If String.IsNullOrEmpty(schema) Then
            Return BracketName(dt.TableName)
        End If
        Return BracketName(schema) & "." & BracketName(dt.TableName)
    End Function
End Class
