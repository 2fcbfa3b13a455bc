Imports System.Windows.Forms
Imports Allied_datamigration

''' <summary>
''' Runs 006's Export in a process of its own, as the form's Export button does (Functions.readline), closing the
''' program's message boxes; the job ends the process itself (End), so returning here means it stopped early.
''' </summary>
Module Runner
    Sub Main(args As String())
        Dim shut As New Timer With {.Interval = 2000, .Enabled = True}
        AddHandler shut.Tick, Sub() Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) f.Close())
        Functions.readline(args(0), args(1))
        Environment.Exit(1)
    End Sub
End Module
