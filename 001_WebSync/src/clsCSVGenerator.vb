' Exports a SQL query result to a CSV file whose fields are separated by question marks and all
' quoted. The constructor only stores the open reader, the column table and the target path.
' doProcess then writes two header rows from the column table, followed by one record per reader
' row, converting each value through ByteArrayToString or CheckData. The reader is disposed when
' doProcess ends, so each instance can export only once.
Imports CsvHelper
Imports System.Text
Imports System.IO

Public Class clsCSVGenerator
    Dim dtSource As SqlClient.SqlDataReader
    Dim dtColumnSource As DataTable
    Dim csvFilePath As String
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Public Sub New(dtSourceData As SqlClient.SqlDataReader, dColDTSource As DataTable, csvFileName As String)
        Try
            dtSource = dtSourceData
            dtColumnSource = dColDTSource
            csvFilePath = csvFileName
        Catch ex As Exception
            log.Error(ex.Message, ex)
        End Try
    End Sub

    Public Function doProcess() As Boolean
        Try
            Dim EntireCSV As New StringBuilder

            Using writer As TextWriter = System.IO.File.CreateText(csvFilePath)
                Using csvData As New CsvWriter(writer)
                    ' Fields are split on question marks, not commas, so whatever reads this file
                    ' must use the same delimiter.
                    csvData.Configuration.Delimiter = "?"
                    csvData.Configuration.QuoteAllFields = True
                    Using dtSource
                        ' Header Part

                        For Each item As DataRow In dtColumnSource.Rows
                            ' The first header row takes column 1 of each column-table row and the
                            ' second takes column 0; both must follow the reader's field order for
                            ' headers to line up with data.
                            csvData.WriteField(item(1).ToString)

                        Next

                        csvData.NextRecord()

                        For Each items As DataRow In dtColumnSource.Rows
                            csvData.WriteField(items(0).ToString)

                        Next
                        csvData.NextRecord()
                        ' End header

                        While dtSource.Read()
                            For i As Long = 0 To dtSource.FieldCount - 1
                                ' Binary values are detected by the runtime type name; a DBNull
                                ' value has a different type name, so nulls fall through to the
                                ' next branch.
                                If dtSource.GetValue(i).GetType().Name = "Byte[]" Then
                                    Dim fieldOrdinal As Integer = dtSource.GetOrdinal(dtSource.GetName(i))
                                    ' Passing Nothing as the buffer returns the field's total
                                    ' length, which sizes the array that the second GetBytes call
                                    ' fills.
                                    Dim fieldSize As Long = dtSource.GetBytes(fieldOrdinal, 0, Nothing, 0, 0)
                                    ' VB array bounds are upper indexes, so this holds exactly
                                    ' fieldSize bytes.
                                    Dim ret = New Byte(fieldSize - 1) {}
                                    dtSource.GetBytes(fieldOrdinal, 0, ret, 0, fieldSize)
                                    csvData.WriteField(ByteArrayToString(ret), True)

                                ElseIf IsDBNull(dtSource.GetValue(i)) Then
                                    csvData.WriteField("", False)

                                Else
                                    csvData.WriteField(CheckData(dtSource.GetValue(i).ToString(), dtSource.GetValue(i)))
                                End If

                            Next
                            csvData.NextRecord()
                        End While
                        dtSource.Close()
                    End Using
                End Using
            End Using
            ' Success means only that the file exists; an exception instead logs and returns
            ' False, and may leave a partly written file.
            If System.IO.File.Exists(csvFilePath) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' BitConverter's dashes are removed and the result is prefixed with \x, e.g. bytes &amp;H1A,
    ''' &amp;H2B give \x1A2B.
    ''' </summary>
    Public Shared Function ByteArrayToString(ba As Byte()) As String

        Dim hex As String = BitConverter.ToString(ba)
        Return "\x" & hex.Replace("-", "")

    End Function
    ''' <summary>
    ''' DateTime values are rebuilt as day, converted month and year joined by dashes, then a
    ''' 24-hour time, e.g. day 5 at 14:03:09 gives 5-month-year 14:03:09; text containing
    ''' System.Byte[] becomes empty.
    ''' </summary>
    Public Function CheckData(data As String, dataType As Object) As String
        Try
            Dim dateFormat As String = "HH:mm:ss"

            If TypeOf dataType Is DateTime Then
                Dim strDay As String = CDate(data).Day
                Dim strMonth As String = clsProcess.MonthConvertor(CDate(data).Month)
                Dim strYear As String = CDate(data).Year
                Dim strTime = CDate(data).ToString(dateFormat)
                data = strDay & "-" & strMonth & "-" & strYear & " " & strTime
            End If

            If data.Contains("System.Byte[]") Then
                Return ""
            Else
                Return data
            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
        End Try
    End Function
End Class
