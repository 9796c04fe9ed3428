Module MemoryManager
    'Module for handling Open Scan in order to free memory resources.
    ' its purpose is to maintain at most Max_Number_Active_Scans scan for each type active, the other should be eliminated if
    '1) they have not been modified (otherwise we will lose their handling) 
    '2) The ResetData function has been called for them

    Private Const Max_Number_Active_Scans As Short = 12 'Maximun number acceptable active Scans

    Private Scans As New Collection
    ''' <summary>
    ''' Always returns True. Only scans older than the newest 12 are offered for release, and going
    ''' downward stops removals from shifting the indices still to visit. A scan whose ResetData
    ''' returns False stays, so the collection can exceed 12.
    ''' </summary>
    Public Function AddNewScan(ByVal Scan As DXI_Scan) As Boolean


        AddNewScan = True
        Scans.Add(Scan)

        For I = Scans.Count - Max_Number_Active_Scans To 1 Step -1

            ' The argument is the current excess over the limit, recomputed after each removal.
            If Scans(I).ResetData(Scans.Count - Max_Number_Active_Scans) Then
                Scans.Remove(I)
            End If
        Next

    End Function

End Module
