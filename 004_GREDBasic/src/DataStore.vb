''' <summary>
''' Keeps one snapshot of a 1-based Single array on disk and its comment strings in memory, so both
''' can be restored later. Save packs Value(1..Camp) at four bytes each, writes them to a file under
''' the application's temp folder and copies any comments into MyComments. ReLoad reads that same
''' file back and rebuilds the collection from MyComments. Save must run before ReLoad, which
''' otherwise leaves both arguments untouched.
''' </summary>
Class DataStore
    Private DataBytes() As Byte
    Private FileSave As String = ""
    Public NComments As Integer
    Public MyComments() As String
    Public Sub Save(ByVal Camp As Integer, ByVal Value() As Single, ByVal Comments As Collection)
        Dim BT(3) As Byte, i As Long, j As Long, k As Long

        ' Each value takes four bytes, so Camp = 3 gives an upper bound of 12, and the values fill
        ' bytes 0 to 11.
        ReDim DataBytes(Camp * 4)

        'Data
        j = 0
        For i = 1 To Camp
            BT = BitConverter.GetBytes(Value(i))
            For k = 0 To 3
                DataBytes(j) = BT(k)
                j = j + 1
            Next
        Next

        If Comments Is Nothing Then
            If FileSave = "" Then
                ' The name is fixed by the first Save; later calls reuse it. The Guid keeps snapshots
                ' taken within the same second apart.
                FileSave = Utility.ApplicationPath & "\temp\" & TimeOfDay & "_" & Guid.NewGuid().ToString("N") & ".dat"
            End If
        Else
            If FileSave = "" Then
                FileSave = Utility.ApplicationPath & "\temp\" & TimeOfDay & "_" & Comments.Count & "_" & Guid.NewGuid().ToString("N") & ".dat"
            End If

            'Comments
            NComments = Comments.Count
            ReDim MyComments(NComments)
            For i = 1 To Comments.Count
                MyComments(i) = Comments.Item(i)
            Next i
        End If

        ' Starting at character 4 keeps the drive colon, as in C:\, while the colons from
        ' TimeOfDay become underscores.
        For i = 4 To Len(FileSave)
            If Mid(FileSave, i, 1) = ":" Or Mid(FileSave, i, 1) = ";" Then Mid(FileSave, i, 1) = "_"
        Next i

        My.Computer.FileSystem.WriteAllBytes(FileSave, DataBytes, False)

        ReDim DataBytes(0)
        GC.Collect()

    End Sub
    Public Sub ReLoad(ByVal Camp As Integer, ByRef Value() As Single, ByRef Comments As Collection)
        If FileSave <> "" Then
            DataBytes = My.Computer.FileSystem.ReadAllBytes(FileSave)
            ReDim Value(Camp)
            Dim j As Long = 0
            For i As Long = 1 To Camp
                Value(i) = BitConverter.ToSingle(DataBytes, j)
                j += 4
            Next
            ReDim DataBytes(0)

            Comments = New Collection
            Comments.Clear()
            For i As Long = 1 To NComments
                Comments.Add(MyComments(i))
            Next i
        End If
    End Sub

End Class
