' Holds mission-wide state as module globals shared with the converter classes: paths,
' configuration, UTM zone and hemisphere, and flags that GPSData sets while loading. Its helpers
' number scans across swaths, split command strings and write Project.Info. They also read the
' propagation velocity from the .svy file and keep one reference time axis per file name so that
' repeated files are padded to match it.
Imports Microsoft.VisualBasic
Imports System.IO

Friend Module MissionData

    Public ApplicationPath As String
    Public MissionPath As String
    Public MySystemConfig As GPRConfigurationNET.GPR_System_Configuration
    Public SystemConfigName As String
    Public X0 As Double
    Public Y0 As Double
    Public Z0 As Double
    Public DirectorySeparator As Char = System.IO.Path.DirectorySeparatorChar

    Public CenterActive As Boolean = False
    ''' <summary>
    ''' Defaults kept until GPSData reads a Projection tag.
    ''' </summary>
    Public ZoneUTM As Integer = 30
    Public HemisphereUTM As Integer = 1

    Public Sub Reset()
        For I As Integer = 1 To 4096
            IdScan(I) = 0
        Next I
    End Sub

    ''' <summary>
    ''' Turns a step within a swath into a running scan number using Static counters that persist
    ''' for the whole run, e.g. swath 1 steps 1 to 50 give 1 to 50, then swath 2 step 1 gives 51.
    ''' </summary>
    Public Function ScanCounter(ByVal IdSwath As Integer, ByVal IdStep As Integer) As Integer
        Static Lastswath As Integer = 0
        Static SwathFirstStep As Integer = 0
        Static MaxStep As Integer = 0
        Dim tempStepId As Integer
        ' A lower swath id starts a new run and clears every counter, so swath 1 step 1 gives 1
        ' again.
        If (IdSwath < Lastswath) Then
            Lastswath = 0
            SwathFirstStep = 0
            MaxStep = 0
        End If

        If (IdSwath > Lastswath) Then ' nuovo ciclo di acquisizione 

            Lastswath = IdSwath
            SwathFirstStep = MaxStep
        End If
        tempStepId = SwathFirstStep + IdStep
        MaxStep = Math.Max(tempStepId, MaxStep)
        Return tempStepId
    End Function

    ''' <summary>
    ''' Clears Commands and adds the non-empty pieces between separators, treating a run of
    ''' separators as one, so ",,a,,b," yields "a" and "b"; Separator is compared one character at a
    ''' time.
    ''' </summary>
    Public Sub StringParser(ByRef LongCommand As String, ByRef Separator As String, ByRef Commands As Collection)
        Dim LC As String
        LC = LongCommand

        Commands.Clear()

        Dim SLen As Integer
        SLen = Len(LongCommand)

        Dim SComand As String
        Dim Camp As Integer = 1
        Do While Camp <= SLen
            Do While Mid(LC, Camp, 1) = Separator And Camp <= SLen
                Camp = Camp + 1
            Loop
            LC = Mid(LC, Camp)
            Camp = 1

            Do While Mid(LC, Camp, 1) <> Separator And Camp <= Len(LC)

                Camp = Camp + 1
            Loop
            SComand = Mid(LC, 1, Camp - 1)
            If Camp > 1 Then Commands.Add(SComand)

            LC = Mid(LC, Camp)
            SLen = Len(LC)
            Camp = 1
        Loop
    End Sub
    ''' <summary>
    ''' PrintLine writes text as is, while WriteLine writes comma-delimited values; the pull-scan
    ''' lines follow the GPS offsets untagged, their number given by the earlier count.
    ''' </summary>
    Public Sub WriteMissionInfo(ByRef Path As String)
        Dim FreeFileHandle As Integer = FreeFile()
        FileOpen(FreeFileHandle, Path & "\Project.Info", OpenMode.Output)
        PrintLine(FreeFileHandle, "<SYSTEM>")
        PrintLine(FreeFileHandle, SystemConfigName)
        ' This is the module's PpsEnabled, not GPSData's field of the same name.
        If PpsEnabled = False Then
            PrintLine(FreeFileHandle, "<NOPPS>")
        End If
        PrintLine(FreeFileHandle, "<PULL SCANS>")
        WriteLine(FreeFileHandle, PullScans.Count)
        PrintLine(FreeFileHandle, "<ENCODER>")
        WriteLine(FreeFileHandle, MySystemConfig.Encoder.Xs, MySystemConfig.Encoder.Ys)

        PrintLine(FreeFileHandle, "<GPS>")
        WriteLine(FreeFileHandle, MySystemConfig.GPS.Xs, MySystemConfig.GPS.Ys)
        For I As Integer = 1 To PullScans.Count
            PrintLine(FreeFileHandle, (PullScans(I)))
        Next
        FileClose(FreeFileHandle)

    End Sub

    ''' <summary>
    ''' Without a .svy file or a matching tag, the current value (100000000 by default) stays.
    ''' </summary>
    Public Sub LoadPropagationVelocity(ByRef MissionPath As String)
        Dim I As Integer
        Dim TempsStr As String
        I = Len(MissionPath)
        Do While Mid(MissionPath, I, 1) <> DirectorySeparator
            I = I - 1
        Loop
        TempsStr = Mid(MissionPath, 1, I)
        Dim MyFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(TempsStr, FileIO.SearchOption.SearchTopLevelOnly, "*.svy")
        Dim PVFound As Boolean = False
        If MyFiles.Count > 0 Then
            Dim StrLine As String = ""

            Dim FreeFileHandle As Integer = FreeFile()
            FileOpen(FreeFileHandle, MyFiles(0), OpenMode.Input)
            Do While Not EOF(FreeFileHandle) And Not PVFound
                StrLine = LineInput(FreeFileHandle)
                Do While Mid(StrLine, 1, 1) <> "<" And Len(StrLine) > 10
                    StrLine = Mid(StrLine, 2)
                Loop
                If Mid(StrLine, 1, 21) = "<PropagationVelocity>" Then
                    I = 22
                    Do While Mid(StrLine, I, 1) <> "<" And I <= Len(StrLine)
                        I = I + 1
                    Loop
                    ' Val takes the text between the 21-character tag and the next "<", so 1.2E8
                    ' gives 120000000 and non-numeric text gives 0; each matching line overwrites
                    ' the value, so the last one wins.
                    PropagationVelocity = Val(Mid(StrLine, 22, I - 22))

                End If
            Loop

            FileClose(FreeFileHandle)
        End If

    End Sub


    Private InfoFiles As Collection = New Collection

    Public IdScan(4096) As Integer

    ' controllo se tra i file già elaborati è già presente il file corrente (Name)
    ' in caso non presente CampX deve essere il valore attuale, 
    ' in caso presente deve essere il massimo tra CampX e il campoX del file trovato

    Public Sub CheckData(ByRef Name As String, ByRef CampX As Integer, ByRef CampY As Integer, ByRef TimeStamp() As Double, ByRef Value() As Single)
        Dim Found As Boolean = False
        Dim I As Integer = 0
        Do While Not Found And I < InfoFiles.Count
            I = I + 1
            Found = Found Or Name = InfoFiles(I).Name
        Loop
        If Found Then
            ' Only a shorter file changes, e.g. stored CampX 5, CampX 3, CampY 2: Value(1..6) is
            ' copied, Start_K is 4, and columns 4 and 5 repeat Value(5) and Value(6). A file with
            ' as many or more columns, and the stored entry, stay as they are.
            If CampX < InfoFiles(I).CampX Then
                Dim J As Integer
                Dim K As Integer
                Dim M As Integer
                Dim NewValue() As Single
                Dim Start_K As Integer

                ReDim NewValue(InfoFiles(I).CampX * CampY)
                K = 0
                For J = 1 To CampX
                    For M = 1 To CampY
                        K = K + 1
                        NewValue(K) = Value(K)
                    Next M
                Next J
                Start_K = K - CampY
                For J = CampX + 1 To InfoFiles(I).CampX
                    For M = 1 To CampY
                        K = K + 1
                        NewValue(K) = Value(Start_K + M)
                    Next M
                Next J

                CampX = InfoFiles(I).CampX
                ' The ByRef arrays are redimensioned, so the caller receives them at the padded
                ' size along with the stored timestamps.
                ReDim TimeStamp(CampX)
                ReDim Value(CampX * CampY)
                K = 0
                For J = 1 To CampX
                    TimeStamp(J) = InfoFiles(I).TimeStamp(J)
                    For M = 1 To CampY
                        K = K + 1
                        Value(K) = NewValue(K)
                    Next M
                Next J
            End If
        Else
            Dim NewInfo As New InfoFile
            NewInfo.Name = Name
            NewInfo.CampX = CampX
            ' The first file under a name sets the reference column count and time axis.
            ReDim NewInfo.TimeStamp(CampX)
            For J As Integer = 1 To CampX
                NewInfo.TimeStamp(J) = TimeStamp(J)
            Next J
            InfoFiles.Add(NewInfo)
        End If

    End Sub


    ''' <summary>
    ''' Set by GPSData.Init when the swath's NMEA log is found.
    ''' </summary>
    Public NmeaExist As Boolean = False
    Public Comments As New Collection
    Public PullScans As New Collection
    Public PpsEnabled As Boolean = True
    Public ApplyPos As Boolean = False
    Public PropagationVelocity As Single = 100000000.0F
End Module
