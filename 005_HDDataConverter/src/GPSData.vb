' Loads one scan's NMEA log and, for a given time, returns the logged sentence closest to it. Init
' finds the folder of the mission path and reads GPSLog_Scan_<id>.nmea there twice, once to count
' lines and once to store them. Only lines with a valid time are kept, in the parallel GpsStr and
' TimeStamp arrays. Init then reads the folder's .svy file for positioning and projection
' settings, writing module-level state as it goes, so it must run before GetGpsStr.
Imports Microsoft.VisualBasic
Imports System.IO
Friend Class GPSData
    Public Enabled As Boolean = False
    Public PPSEnabled As Boolean = False
    ''' <summary>
    ''' Starts as the module's MissionPath; Init replaces it with the log path, or with an empty
    ''' string when that file is absent.
    ''' </summary>
    Public FileNmea As String = MissionPath
    Public TotalStationEnabled As Boolean = False
    Public InternalPositioning As Boolean = False
    Private UpperFolder As String
    Public Sub Init(ByVal MissionPath As String, ByVal IdSwath As String)
        FileNmea = MissionPath

        Dim I As Integer = Len(FileNmea)

        ' Walks back to the last slash or backslash, which the path is expected to contain.
        Do While Mid(FileNmea, I, 1) <> "\" And Mid(FileNmea, I, 1) <> "/"
            I = I - 1
        Loop
        ' UpperFolder keeps the trailing separator, so a file name can be appended directly, and
        ' IsWithTotalStation searches this same folder.
        UpperFolder = Mid(FileNmea, 1, I)
        FileNmea = Mid(FileNmea, 1, I) & "GPSLog_Scan_" & IdSwath & ".nmea"




        If My.Computer.FileSystem.FileExists(FileNmea) Then
            NmeaExist = True
            Dim FreeFileHandle As Integer = FreeFile()

            FileOpen(FreeFileHandle, FileNmea, OpenMode.Input)
            Camp = 0
            Do While Not EOF(FreeFileHandle)
                LineInput(FreeFileHandle)
                Camp = Camp + 1
            Loop
            FileClose(FreeFileHandle)
            ' A log of a single line is not treated as usable.
            Enabled = Camp > 1
            ' Sized by the raw line count with slot 0 unused; filtering can only lower the count,
            ' so the arrays are never too small.
            ReDim GpsStr(Camp)
            ReDim TimeStamp(Camp)
            FreeFileHandle = FreeFile()
            FileOpen(FreeFileHandle, FileNmea, OpenMode.Input)
            Camp = 0

            Try
            Do While Not EOF(FreeFileHandle)

                Camp = Camp + 1
                GpsStr(Camp) = LineInput(FreeFileHandle)
                TimeStamp(Camp) = GetTimeStamp(GpsStr(Camp))
                ' A line without a valid time is dropped by stepping Camp back, so the next line
                ' overwrites its slot and Camp ends as the number of kept sentences.
                If TimeStamp(Camp) < 0 Then

                    Camp = Camp - 1
                End If
            Loop
            Finally
            FileClose(FreeFileHandle)
            End Try

        Else
            FileNmea = ""
        End If
        ' Runs whether or not the log exists, since these settings come from the separate .svy
        ' file.
        TotalStationEnabled = IsWithTotalStation()


    End Sub
    ''' <summary>
    ''' Returns seconds of day from the hhmmss.ss time in TStr(2), e.g. 123519.50 gives 45319.5; -1
    ''' unless the line starts with "$", has exactly one "*" and has a numeric time.
    ''' </summary>
    Private Function GetTimeStamp(ByVal GpsStr As String) As Double
        Dim I As Integer
        Dim TStr() As String
        Dim GTime As Double
        Dim ParserIndex As Integer

        Dim Slen As Integer = Len(GpsStr)
        Dim Camp As Integer = 0
        For I = 1 To Slen
            If Mid(GpsStr, I, 1) = "*" Then
                Camp = Camp + 1
            End If
        Next I
        If Mid(GpsStr, 1, 1) <> "$" Or
        Camp <> 1 Then
            GTime = -1
        Else
            ReDim TStr(0)
            GRED_Basic.Utility.ParserString(GpsStr, ",", ParserIndex, TStr)
            If IsNumeric(TStr(2)) Then
                GTime = (CInt(Mid(TStr(2), 1, 2)) * 3600 + CInt(Mid(TStr(2), 3, 2)) * 60) + Val(Mid(TStr(2), 5))
            Else
                GTime = -1
            End If
        End If
        Return GTime

    End Function

    Public Function GetGpsStr(ByVal Time_Stamp As Double) As String
        Static I As Integer = 1
        Dim GpsLine As String
        Dim P1 As Double


        If Time_Stamp < TimeStamp(I) Then
            I = 1
        End If

        P1 = 10000000
        Dim P2 As Double = Math.Abs(Time_Stamp - TimeStamp(I))
        ' Steps forward while the distance shrinks, e.g. times 10, 11, 12, 13 and query 11.8 give
        ' distances 1.8, 0.8, 0.2, 1.2, stopping at I = 4 and then stepping back to 12.
        Do While P2 < P1 And I < Camp

            P1 = P2
            I = I + 1
            P2 = Math.Abs(Time_Stamp - TimeStamp(I))
        Loop

        If P2 >= P1 Then
            I = Math.Max((I - 1), 1)
        End If
        GpsLine = GpsStr(I)
        Return GpsLine
    End Function
    Private Function IsWithTotalStation() As Boolean
        ' Only the first .svy file returned is read.
        Dim MyFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(UpperFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.svy")
        IsWithTotalStation = False
        If MyFiles.Count > 0 Then
            Dim Camp As Integer
            Dim StrLine As String = ""
            Dim FreeFileHandle As Integer = FreeFile()
            FileOpen(FreeFileHandle, MyFiles(0), OpenMode.Input)
            Do While Not EOF(FreeFileHandle)
                StrLine = LineInput(FreeFileHandle)
                If Len(StrLine) > 25 Then
                    Camp = 1
                    Do While Mid(StrLine, Camp, 1) <> "<" And Camp <= Len(StrLine)
                        Camp = Camp + 1

                    Loop
                    If Mid(StrLine, Camp, 24) = "<PositioningSystem Type=" Then
                        ' The value is read 25 characters after "<", skipping the one character
                        ' after "=", so Type="TS..." sets the total-station flag; a later
                        ' PositioningSystem line overwrites all three flags.
                        IsWithTotalStation = UCase(Mid(StrLine, Camp + 25, 2)) = "TS"
                        PPSEnabled = UCase(Mid(StrLine, Camp + 25, 3)) = "PPS"
                        InternalPositioning = UCase(Mid(StrLine, Camp + 25, 3)) = "INT"
                    ElseIf Mid(StrLine, Camp, 16) = "<Projection Name" Then
                        ' Camp restarts at the absolute 17th character, not relative to "<", and
                        ' runs to the first ">"; for a tag ending in UTM 33N"> the zone text is "
                        ' 33" and the hemisphere is N, giving 1.
                        Camp = 17
                        Do While Mid(StrLine, Camp, 1) <> ">"
                            Camp = Camp + 1
                        Loop
                        ZoneUTM = Mid(StrLine, Camp - 5, 3)
                        If UCase(Mid(StrLine, Camp - 2, 1)) = "N" Then
                            HemisphereUTM = 1
                        Else
                            HemisphereUTM = 0
                        End If
                    End If


                End If

            Loop

            FileClose(FreeFileHandle)


        End If
        Return IsWithTotalStation
    End Function

    ''' <summary>
    ''' GpsStr and TimeStamp are parallel 1-based arrays; Camp counts the valid entries.
    ''' </summary>
    Private GpsStr() As String

    Private TimeStamp() As Double
    Private Camp As Integer
End Class
