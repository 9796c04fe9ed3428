''' <summary>
''' Follows a pipe-shaped trace through a Detection_Layer grid, storing its cells as 1-based X and Y
''' index lists. Two modes share the point arrays. CheckTPipe builds a whole T-pipe in one call by
''' stepping along Y and following the X position with TrackTPipe. StartLPipe seeds an L-pipe, and
''' CheckLPipe extends it by one X column per call, marking claimed cells with value 3. Once
''' ValidPoints is set, GetPoints, GetAllPoints and BelongToMe read the stored points, and Reset
''' returns the object to its empty state.
''' </summary>
Friend Class Detection_Track

  Public Status As Short
  Public MaxIndexX As Integer
  Public Id As Integer
  Public CurrentIdTrack As Integer

  Public IdxMin As Integer
  Public IdxMax As Integer

  ''' <summary>
  ''' Set only when a track passes its score or validity check; the point getters do nothing while
  ''' it is False.
  ''' </summary>
  Public ValidPoints As Boolean = False


  Private MyDetectionLayer As Detection_Layer

  Private Max_Points As Integer = 0
  ''' <summary>
  ''' Number of stored points; the arrays are 1-based, so entries 1 to NPoints are valid.
  ''' </summary>
  Private NPoints As Integer
  Private IdX() As Integer
  Private IdY() As Integer
  ''' <summary>
  ''' Y offsets tried around the last L-pipe point, filled by StartLPipe.
  ''' </summary>
  Private DeltaY(4) As Short

  '*********************************************************************************************

  Public Sub Reset()

    Status = Detection_Status_Null
    Max_Points = 0
    NPoints = 0
    MaxIndexX = 0
    IdxMin = 0
    IdxMax = 0
    Id = 0
    ReDim IdX(0)
    ReDim IdY(0)
    ValidPoints = False

  End Sub

  '*********************************************************************************************

  Public Sub GetPoints(ByVal IndexXMin As Integer, ByVal IndexXMax As Integer, ByRef N As Integer, ByRef IndexX() As Integer, ByRef IndexY() As Integer)

    Dim I As Integer

    ' When ValidPoints is False, N and the arrays are left as the caller passed them.
    If ValidPoints Then

      ' A first pass counts matches so the output arrays can be sized, with element 0 unused.
      ' Example: stored X values 5, 6, 9 and range 5 to 8 give N = 2.
      N = 0
      For I = 1 To NPoints
        If IdX(I) >= IndexXMin And IdX(I) <= IndexXMax Then
          N += 1
        End If
      Next I

      ReDim IndexX(N)
      ReDim IndexY(N)

      N = 0
      For I = 1 To NPoints
        If IdX(I) >= IndexXMin And IdX(I) <= IndexXMax Then
          N += 1
          IndexX(N) = IdX(I)
          IndexY(N) = IdY(I)
        End If
      Next I

    End If

  End Sub

  '*********************************************************************************************

  Public Sub GetAllPoints(ByRef N As Integer, ByRef IndexX() As Integer, ByRef IndexY() As Integer)

    If ValidPoints Then

      N = NPoints

      ReDim IndexX(N)
      ReDim IndexY(N)

      For I As Integer = 1 To NPoints
        IndexX(I) = IdX(I)
        IndexY(I) = IdY(I)
      Next I

    End If

  End Sub

  '*********************************************************************************************

  Public Sub CheckTPipe(ByRef Detection_Layer As Detection_Layer, ByVal Index_X As Integer, ByVal Reverse As Boolean)

    Static MinPoints As Integer = 0
    Static i0Max As Integer = 0
    Static MinScore As Byte = 0

    Dim i As Integer
    Dim i0 As Integer
    Dim n As Integer
    Dim IndexY As Integer
    Dim IndexX As Integer
    Dim ByteValue As Byte

    Dim Found As Boolean = False

    Dim Score As Byte = 0

    '************

    MyDetectionLayer = Detection_Layer

    ' Static locals in an instance method persist per object, so these thresholds are read once
    ' and survive Reset. Example: DetectionParameters(5) = 10 with CampY 100 gives i0Max 90 and
    ' MinScore 20.
    If MinPoints = 0 Then

      MinPoints = MyDetectionLayer.MyProcessingSettings.DetectionParameters(5)
      i0Max = MyDetectionLayer.CampY - MinPoints
      MinScore = MinPoints * 2

    End If

    NPoints = 0

    Score = 0

    i0 = 1
    ByteValue = 0

    ' Searches from Y = 1 for the first non-zero cell, stopping at i0Max so that at least
    ' MinPoints rows remain after it.
    While i0 <= i0Max And ByteValue = 0

      ByteValue = MyDetectionLayer.GetValue(Reverse, Index_X, i0)
      If ByteValue > 0 Then
        'Check points width
        If Not Check_T_Pipe_Width(Reverse, Index_X, i0) Then
          ByteValue = 0
        End If
      End If
      If ByteValue = 0 Then

        i0 += 1

      End If

    End While

    ' With NPoints 0, the first TrackTPipe call only stores the start point and returns True. Each
    ' later row tries value 2 first and then value 1. A row with no match adds nothing, and
    ' tracking continues from the last X found.
    If ByteValue > 0 Then

      If Not TrackTPipe(2, Reverse, Index_X, i0, ByteValue, Score) Then  'we have found it from 'above', we try it from 'bottom'
        TrackTPipe(1, Reverse, Index_X, i0, ByteValue, Score)
      End If

      i0 += 1
      For IndexY = i0 To MyDetectionLayer.CampY

        If Not TrackTPipe(2, Reverse, Index_X, IndexY, ByteValue, Score) Then  'we have found it from 'above', we try it from 'bottom'
          TrackTPipe(1, Reverse, Index_X, IndexY, ByteValue, Score)
        End If

      Next IndexY

    End If

    ' Each matched point adds its value (1 or 2) to Score, capped at 255, on top of the first
    ' cell's value.
    If Score >= MinScore Then

      'We have found the point.
      Status = Detection_Status_Completed
      ValidPoints = True
      Id = MyVar.GetTargetIndex()

      ' Points were collected in reversed Y order; this maps them back, e.g. with CampY 100, Y 1
      ' becomes 100.
      If Reverse Then
        For i = 1 To NPoints
          IdY(i) = MyDetectionLayer.CampY - IdY(i) + 1
        Next i
      End If

      'we want to know start and end point of the pipe
      IdxMin = IdX(1)
      IdxMax = IdX(1)
      For i = 2 To NPoints
        IdxMin = Math.Min(IdxMin, IdX(i))
        IdxMax = Math.Max(IdxMax, IdX(i))
      Next

    Else

      ' On failure every field is cleared, including any Id already held.
      Reset()

    End If

  End Sub

  '*********************************************************************************************

  Private Function Check_T_Pipe_Width(ByVal Reverse As Boolean, ByVal Index_X As Integer, ByVal i0 As Integer) As Boolean

    Dim C As Integer
    Dim J As Integer

    ' C counts the cell at i0 plus the contiguous non-zero cells at higher and then lower Y,
    ' stopping once it reaches 6.
    C = 1
    J = i0 + 1
    While MyDetectionLayer.GetValue(Reverse, Index_X, J) > 0 And C < 6
      C += 1
      J += 1
    End While

    J = i0 - 1
    While MyDetectionLayer.GetValue(Reverse, Index_X, J) > 0 And C < 6
      C += 1
      J -= 1
    End While

    If C >= 2 And C <= 5 Then

      Check_T_Pipe_Width = True

    Else

      Check_T_Pipe_Width = True

    End If

  End Function

  '*********************************************************************************************

  Private Function TrackTPipe(ByVal RefValue As Byte, ByVal Reverse As Boolean,
                              ByRef IndexX As Integer, ByRef IndexY As Integer,
                              ByRef ByteValue As Byte, ByRef Score As Byte) As Boolean

    Static SearchAhead As Integer = 7
    Const MaxSearchAhead As Integer = 8
    ' Offsets tried around the previous X, filled on the first point in the order 0, 1, -1, 2, -2,
    ' 3, -3, so nearer and positive offsets win; SearchAhead 7 uses all of them.
    Static DeltaX(MaxSearchAhead * 2) As Integer

    Dim Mustcontinue As Boolean
    Dim DeltaIndex As Integer

    Mustcontinue = False

    If NPoints = 0 Then

      ' Sized to CampY because the caller adds at most one point per Y row, so NPoints cannot
      ' exceed CampY.
      ReDim IdX(MyDetectionLayer.CampY)
      ReDim IdY(MyDetectionLayer.CampY)

      NPoints += 1
      IdX(NPoints) = IndexX
      IdY(NPoints) = IndexY

      'We always go forward !

      DeltaX(1) = 0
      DeltaIndex = 1

      'Look at the neighbourghoods

      For i As Integer = 1 To 3
        DeltaIndex += 1
        DeltaX(DeltaIndex) = (i)
        DeltaIndex += 1
        DeltaX(DeltaIndex) = (-i)
      Next i

      Score = ByteValue
      MaxIndexX = IndexX
      Mustcontinue = True

    Else

      'We have found some... and we must continue

      DeltaIndex = 1
      ByteValue = 0
      ' Stops at the first offset whose cell equals RefValue, leaving RefValue in ByteValue.
      ' Example: previous X 40 and a matching cell at 41 give a new point at X 41.
      While DeltaIndex <= SearchAhead And ByteValue <> RefValue

        ByteValue = MyDetectionLayer.GetValue(Reverse, IdX(NPoints) + DeltaX(DeltaIndex), IndexY)

        If ByteValue = RefValue Then
          'Check points width
          If Not Check_T_Pipe_Width(Reverse, IdX(NPoints) + DeltaX(DeltaIndex), IndexY) Then
            ByteValue = 0
          End If
        End If

        If Not ByteValue = RefValue Then
          DeltaIndex += 1
        End If

      End While

      If ByteValue = RefValue Then

        'We have found a point, so lets add it to the track

        NPoints += 1

        IdX(NPoints) = IdX(NPoints - 1) + DeltaX(DeltaIndex)
        IdY(NPoints) = IndexY

        ' Score is widened to Integer before the addition, so the sum saturates at 255 instead of
        ' overflowing the Byte.
        Score = CByte(Math.Min(CInt(Score) + ByteValue, Byte.MaxValue))
        MaxIndexX = Math.Max(IdX(NPoints), MaxIndexX)
        Mustcontinue = True

      End If

    End If

    TrackTPipe = Mustcontinue

  End Function

  '*********************************************************************************************

  Public Sub StartLPipe(ByRef Detection_Layer As Detection_Layer, ByVal Index_X As Integer, ByVal Index_Y As Integer)

    MyDetectionLayer = Detection_Layer

    ' The limit is re-read and the arrays reallocated, so starting a new L-pipe discards earlier
    ' points.
    Max_Points = MyVar.Detection_Max__points_L_Pipe

    ReDim IdX(Max_Points)
    ReDim IdY(Max_Points)
    NPoints = 1
    IdX(1) = Index_X
    IdY(1) = Index_Y

    ' Value 3 marks the cell as claimed; CheckLPipe only extends onto cells holding 2, so a
    ' claimed cell is not taken again.
    MyDetectionLayer.SetValue(False, Index_X, Index_Y, 3)
    Status = Detection_Status_Active

    DeltaY(0) = 0
    DeltaY(1) = 1
    DeltaY(2) = -1
    DeltaY(3) = 2
    DeltaY(4) = -2

  End Sub

  '*********************************************************************************************

  Public Sub CheckLPipe(ByVal Index_X As Integer)

    Dim i As Integer
    Dim IndexY As Integer

    i = 0
    IndexY = IdY(NPoints)

    ' Tries DeltaY(0) to DeltaY(2), that is the same row, one up and one down; i never exceeds 2,
    ' so the entries for offsets 2 and -2 are not reached.
    While i < 2 And MyDetectionLayer.GetValue(False, Index_X, IndexY) <> 2

      i += 1
      IndexY = IdY(NPoints) + DeltaY(i)

    End While

    If MyDetectionLayer.GetValue(False, Index_X, IndexY) = 2 Then

      NPoints += 1
      ' When the arrays fill, the older half is dropped. Example: with a limit of 1000, Shift(500)
      ' moves entries 500 to 1000 into 1 to 501, and the new point then goes into slot 501.
      If NPoints = MyVar.Detection_Max__points_L_Pipe Then

        Shift(MyVar.Detection_Max__points_L_Pipe / 2)

      End If
      IdX(NPoints) = Index_X
      IdY(NPoints) = IndexY

      MyDetectionLayer.SetValue(False, Index_X, IndexY, 3)

      ' Validity is checked until it first succeeds, so a target Id is assigned only once per
      ' track.
      If Not ValidPoints Then

        ValidPoints = CheckValidLPipe()

        If ValidPoints Then

          Id = MyVar.GetTargetIndex()

        End If

      End If

    Else

      ' With no matching cell in this column, the track ends once the X gap since its last point,
      ' scaled by XCell, reaches Detection_L_Track_Loss. Example: last X 100, current X 120 and
      ' XCell 0.05 give 1.0.
      If (Index_X - IdX(NPoints)) * MyDetectionLayer.XCell >= MyVar.Detection_L_Track_Loss Then

        Status = Detection_Status_Completed

      End If

    End If

  End Sub

  '*********************************************************************************************

  Public Sub Shift(ByVal N As Integer)

    Dim i As Integer
    Dim J As Integer

    J = 0
    ' Keeps points N to NPoints, moved to the front; point N itself is kept, so Shift(1) changes
    ' nothing.
    For i = N To NPoints
      J += 1
      IdX(J) = IdX(i)
      IdY(J) = IdY(i)
    Next i

    NPoints = J

  End Sub

  '*********************************************************************************************

  Private Function CheckValidLPipe() As Boolean

    ' Evaluated only on this instance's first call, using the layer set at that time.
    Static MinPointsValid As Integer = MyVar.Detection_L_Track_Init / MyDetectionLayer.XCell

    Dim Score As Integer
    Dim i As Integer

    Score = 0
    CheckValidLPipe = False

    For i = 2 To NPoints

      ' Consecutive X steps raise the score and any other step lowers it; the running score must
      ' reach MinPointsValid at some point. Example: threshold 3 with X values 10, 11, 12, 14, 15
      ' gives 1, 2, 1, 2, which is not valid.
      If (IdX(i) - IdX(i - 1)) = 1 Then

        Score += 1

      Else

        Score -= 1

      End If

      If Score >= MinPointsValid Then

        CheckValidLPipe = True

      End If

    Next i

  End Function

  '*********************************************************************************************

  Public Function BelongToMe(ByVal PointIdX As Integer, ByVal PointIdY As Integer, ByVal RangeDx As Integer, ByVal RangeDy As Integer) As Boolean

    BelongToMe = False

    ' Compares only against the most recent point, with both ranges inclusive.
    If Math.Abs(PointIdY - IdY(NPoints)) <= RangeDy AndAlso Math.Abs(PointIdX - IdX(NPoints)) <= RangeDx Then

      BelongToMe = True

    End If

  End Function

End Class
