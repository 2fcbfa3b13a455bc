Imports System.IO
Imports Xunit
Imports post_data_layer.common_connection

' The INI calls of 013's common_connection reach the kernel32 stand-in through its own Declare lines.
Public Class IniFileTests
    Implements IDisposable
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "standins_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub WritingCreatesTheFileAndReadingIgnoresCase()
        Dim ini = dir & "\localdata.ini"
        writeIniValue(ini, "LOCAL", "ProductName", "RPOS7")
        writeIniValue(ini, "LOCAL", "sqltype", "sql")
        writeIniValue(ini, "DEALER", "DealerId", "7")
        writeIniValue(ini, "local", "PRODUCTNAME", "RPOS6")
        Assert.Equal("[LOCAL]" & vbCrLf & "ProductName=RPOS6" & vbCrLf & "sqltype=sql" & vbCrLf & vbCrLf & "[DEALER]" & vbCrLf & "DealerId=7" & vbCrLf,
                     File.ReadAllText(Path.Combine(dir, "localdata.ini")))
        Assert.Equal("RPOS6", readIniValue(ini, "Local", "productname"))
        Assert.Equal("", readIniValue(ini, "LOCAL", "missing"))
        Assert.Equal("", readIniValue(dir & "\none.ini", "LOCAL", "ProductName"))
    End Sub

    <Fact>
    Public Sub NothingAsValueDeletesTheKeyAndNothingAsKeyTheSection()
        Dim ini = Path.Combine(dir, "a.ini")
        File.WriteAllText(ini, "[A]" & vbLf & "x=1" & vbLf & "y=2" & vbLf & "[B]" & vbLf & "z=3" & vbLf)
        ' Mono copies each ByVal String back after the call and fails on a Nothing; the file is written by then.
        Record.Exception(Sub() writeIniValue(ini, "a", "X", Nothing))
        Record.Exception(Sub() writeIniValue(ini, "b", Nothing, Nothing))
        Assert.Equal("[A]" & vbLf & "y=2" & vbLf, File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub HandWrittenFileIsReadTheWindowsWay()
        Dim ini = Path.Combine(dir, "auth.cfg")
        File.WriteAllText(ini, "; dealer" & vbCrLf & "[ DEALER ]" & vbCrLf & "  DealerName = ""A B""  " & vbCrLf & "DealerName=second" & vbCrLf & "Website=" & New String("w"c, 400) & vbCrLf)
        Assert.Equal("A B", readIniValue(dir & "\auth.cfg", "dealer", "dealername"))
        ' 013 passes its buffer's capacity, 255, as nSize: a longer value comes back cut to nSize - 1.
        Assert.Equal(New String("w"c, 254), readIniValue(ini, "DEALER", "Website"))
    End Sub
End Class
