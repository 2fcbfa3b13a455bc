' Tests of the Infragistics stand-in: the grid, combo editor and day view as the forms use them (under Xvfb), and Infragistics.Excel over NPOI.
Imports System.IO
Imports System.Reflection
Imports Infragistics.Excel
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinSchedule
Imports Xunit

Public Class StandInTests
    Implements IDisposable
    Private ReadOnly form As New Form()

    Private Shared Function Table() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("Code", GetType(Integer)) : t.Columns.Add("Name", GetType(String))
        t.Rows.Add(1, "Anna") : t.Rows.Add(2, "Ben")
        Return t
    End Function
    ''' <summary>Calls a control's protected On... method, as its window message would.</summary>
    Private Shared Sub Raise(target As Object, method As String, e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    <Fact>
    Public Sub GridShowsTableAndRaisesDoubleClickCellWithTheCellWhoseValueGoesBack()
        Dim grid As New UltraGrid() With {.Dock = DockStyle.Fill}
        form.Controls.Add(grid) : form.Show()
        Dim layoutColumns As String = Nothing, clicked As UltraGridCell = Nothing
        AddHandler grid.InitializeLayout, Sub(s, e) layoutColumns = String.Join(",", e.Layout.Bands(0).Columns.Select(Function(c) c.Key))
        AddHandler grid.DoubleClickCell, Sub(s, e)
                                             clicked = e.Cell
                                             e.Cell.Value = "Bea"
                                         End Sub
        Dim t = Table()
        grid.DataSource = t
        Assert.Equal("Code,Name", layoutColumns)
        Raise(grid.View, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 1))
        Assert.Equal("Name", clicked.Column.Key)
        Assert.Equal(1, clicked.Row.Index)
        Assert.Equal("Bea", t.Rows(1)("Name"))
        Assert.Equal("Bea", grid.View.Rows(1).Cells(1).FormattedValue)
    End Sub

    <Fact>
    Public Sub ComboEditorGivesTheSelectedRowsDataValue()
        Dim combo As New UltraComboEditor()
        form.Controls.Add(combo)
        Dim changes = 0
        AddHandler combo.ValueChanged, Sub() changes += 1
        combo.DataSource = Table() : combo.ValueMember = "Code" : combo.DisplayMember = "Name"
        combo.SelectedIndex = 1
        Assert.Equal(1, changes)
        Assert.Equal(2, combo.SelectedItem.DataValue)
        Assert.Equal(2, combo.Value)
        Assert.Equal("Ben", combo.Text)
    End Sub

    <Fact>
    Public Sub DayViewDoubleClickOnAFreeSlotAsksBeforeDisplayAppointmentDialogForThatSlot()
        Dim info As New UltraCalendarInfo()
        Dim view As New UltraDayView() With {.CalendarInfo = info, .Size = New Drawing.Size(400, 600), .TimeSlotInterval = TimeSlotInterval.FifteenMinutes}
        form.Controls.Add(view) : form.Show()
        Dim day = New Date(2030, 1, 7)
        info.LogicalDayOffset = TimeSpan.FromHours(9) : info.LogicalDayDuration = TimeSpan.FromHours(9)
        info.SelectedDateRanges.Add(day, 0)
        Dim asked As Date?, cancel = True
        AddHandler info.BeforeDisplayAppointmentDialog, Sub(s, e)
                                                            asked = view.SelectedTimeSlotRange.StartDateTime
                                                            e.Cancel = cancel
                                                        End Sub
        ' The third slot of the day: 09:30.
        Dim slot3 As New MouseEventArgs(MouseButtons.Left, 2, UltraDayView.TimeWidth + 10, view.HeaderHeight + 2 * UltraDayView.SlotHeight + 5, 0)
        Raise(view, "OnMouseDoubleClick", slot3)
        Assert.Equal(day.AddHours(9.5), asked.Value)
        Assert.Equal(0, info.Appointments.Count)
        cancel = False
        Raise(view, "OnMouseDoubleClick", slot3)
        Assert.Equal(day.AddHours(9.5), info.Appointments(0).StartDateTime)
        ' A double-click on the now booked slot is no free slot: nothing is asked.
        asked = Nothing
        Raise(view, "OnMouseDoubleClick", slot3)
        Assert.Null(asked)
    End Sub

    <Theory>
    <InlineData("xlsx", WorkbookFormat.Excel2007)>
    <InlineData("xls", WorkbookFormat.Excel97To2003)>
    Public Sub WorkbookIsWrittenAndReadBack(ext As String, format As WorkbookFormat)
        Dim file = Path.Combine(Path.GetTempPath(), "igstandin." & ext)
        Dim wb As New Workbook(format)
        Dim ws = wb.Worksheets.Add("Data")
        ws.Rows(0).Cells(0).Value = "Name" : ws.Rows(0).Cells(2).Value = "When"
        ws.Rows(1).Cells(0).Value = "Anna" : ws.Rows(1).Cells(2).Value = New Date(2030, 1, 7)
        wb.Save(file)
        Dim back = Workbook.Load(file)
        Dim sheet = back.Worksheets("Data")
        Dim cells = sheet.Rows.SelectMany(Function(r) r.Cells).Select(Function(c) c.RowIndex & "," & c.ColumnIndex).ToList()
        Assert.Equal({"0,0", "0,2", "1,0", "1,2"}, cells)
        Assert.Equal("Anna", sheet.Rows(1).Cells(0).Value)
        Assert.Null(sheet.Rows(1).Cells(1).Value)
        Assert.Equal(New Date(2030, 1, 7).ToOADate(), sheet.Rows(1).Cells(2).Value)
        Assert.Contains("YY", sheet.Rows(1).Cells(2).CellFormat.FormatString.ToUpper())
        Assert.Contains("Key not found", Assert.ThrowsAny(Of Exception)(Function() back.Worksheets("Missing")).Message)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub
End Class
