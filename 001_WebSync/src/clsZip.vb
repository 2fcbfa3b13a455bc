' Packs a directory into a zip archive saved beside it, and splits a file into numbered,
' near-equal part files in a target directory. doZip passes zip errors on to its caller, while
' createChunuktheFiles logs any failure and reports it through its Boolean result.
Imports Ionic.Zip
Imports log4net
Imports System.IO

Public Class clsZip
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Sub New()
    End Sub
    Public Sub doZip(ByVal backupBir As String, Optional enableZip64 As Boolean = False)
        Try
            Using Zfile As ZipFile = New ZipFile()
                Zfile.AddDirectory(backupBir)
                'Allowing Zip64 option only when it is requested
                If enableZip64 Then
                    log.Info("UseZip64WhenSaving config is set as Zip64Option.Always ")
                    ' Zip64 lifts the classic 4 GB size limit on archives and entries.
                    Zfile.UseZip64WhenSaving = Zip64Option.Always
                End If
                Zfile.Save(backupBir & ".zip")

            End Using
        Catch ex As ZipException
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' A length of zero cannot give an Integer chunk count, so that case ends in the log and a
    ''' False result.
    ''' </summary>
    Function createChunuktheFiles(ByVal ZipFile As String, ByVal TargetDiretory As String, ByVal length As Long) As Boolean
        createChunuktheFiles = False
        Try

            Using fs As FileStream = New FileStream(ZipFile, FileMode.Open, FileAccess.Read)
            Dim chunkNos, chunkLen As Integer
            ' The quotient is rounded up, so no chunk is longer than length. For 2500 bytes and a
            ' length of 1000, that is 3 chunks of 834 bytes.
            chunkNos = Math.Ceiling(CDbl(fs.Length) / length)
            ' An empty file is still written as a single part.
            If chunkNos = 0 Then
                chunkNos = 1
            End If
            ' With 2500 bytes in 3 chunks the parts hold 834, 834 and 832 bytes, the last read
            ' getting only what remains.
            chunkLen = Math.Ceiling(fs.Length / chunkNos)
            If Not Directory.Exists(TargetDiretory) Then
                Directory.CreateDirectory(TargetDiretory)
            End If
            For i As Integer = 0 To chunkNos - 1
                Dim file As String = Path.GetFileNameWithoutExtension(ZipFile)
                Dim extension As String = Path.GetExtension(ZipFile)
                ' For "backup.zip" the parts are "backup.00000.zip.tmp", "backup.00001.zip.tmp"
                ' and so on, and existing parts of the same name are overwritten.
                Using ofs As FileStream = New FileStream(TargetDiretory & "\" & file & "." & i.ToString().PadLeft(5, "0") & extension & ".tmp", FileMode.Create, FileAccess.Write)
                Dim tmp As Integer = 0
                Dim data(chunkLen - 1) As Byte
                ' Reads continue along the shared input stream, and only the bytes actually read
                ' are written, so an empty input still leaves one empty part.
                tmp = fs.Read(data, 0, chunkLen)
                If tmp > 0 Then
                    ofs.Write(data, 0, tmp)
                End If
                End Using
            Next
            End Using
            createChunuktheFiles = True

        Catch ex As Exception
            log.Error(ex.Message)
        End Try
    End Function
End Class
