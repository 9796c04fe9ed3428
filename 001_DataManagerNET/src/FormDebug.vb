''' <summary>
''' A debug window shows per-channel sweep statistics in a DataGrid, where a channel id's row is the
''' id minus 1. Init must run first to add 38 rows and reset the counters. The Boolean addSweep
''' overload counts stored and interpolated sweeps. The Integer overload counts incoming sweeps and
''' tracks the smallest and largest DWheelcounter.
''' </summary>
Friend Class FormDebug
    Dim NChannels As Integer = 60
    Dim IdCh(NChannels) As Integer
    Dim InSweeps(NChannels) As Integer
    Dim NSweeps(NChannels) As Integer
    Dim NInterpolatedSweeps(NChannels) As Integer
    Dim Wheel_Counter(NChannels) As Integer
    Dim DXMin(NChannels) As Integer
    Dim DX_Max(NChannels) As Integer
    Public Sub Init()
        For I = 1 To 38
            DataGrid.Rows.Add()
            DataGrid.Rows(I - 1).Cells(0).Value = CStr(I)
            DataGrid.Rows(I - 1).Cells(1).Value = "0"
            DataGrid.Rows(I - 1).Cells(2).Value = "0"
            DataGrid.Rows(I - 1).Cells(3).Value = "0"
            DataGrid.Rows(I - 1).Cells(4).Value = "0"
            NInterpolatedSweeps(I) = 0
            ' Starts at 1000 so that the first Math.Min takes the reported value whenever it is
            ' below 1000.
            DXMin(I) = 1000
            DX_Max(I) = 0
        Next I
        Me.Show()

    End Sub
    Public Sub addSweep(ByVal IdChannel As Integer, ByVal Interpolated As Boolean)
        NSweeps(IdChannel) = NSweeps(IdChannel) + 1
        If Interpolated Then NInterpolatedSweeps(IdChannel) = NInterpolatedSweeps(IdChannel) + 1
        DataGrid.Rows(IdChannel - 1).Cells(1).Value = CStr(NSweeps(IdChannel))
        DataGrid.Rows(IdChannel - 1).Cells(2).Value = CStr(NInterpolatedSweeps(IdChannel))
    End Sub
    ''' <summary>
    ''' This overload is chosen whenever the second argument is an Integer. Channel ids must be from
    ''' 1 to 38 to reach an existing row.
    ''' </summary>
    Public Sub addSweep(ByVal IdChannel As Integer, ByVal DWheelcounter As Integer)
        InSweeps(IdChannel) = InSweeps(IdChannel) + 1
        DXMin(IdChannel) = Math.Min(DXMin(IdChannel), DWheelcounter)
        DX_Max(IdChannel) = Math.Max(DX_Max(IdChannel), DWheelcounter)
        DataGrid.Rows(IdChannel - 1).Cells(3).Value = CStr(InSweeps(IdChannel))
        DataGrid.Rows(IdChannel - 1).Cells(4).Value = CStr(DXMin(IdChannel))
        DataGrid.Rows(IdChannel - 1).Cells(5).Value = CStr(DX_Max(IdChannel))
    End Sub
End Class
