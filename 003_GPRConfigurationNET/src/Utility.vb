''' <summary>
''' Shared helpers for the configuration classes: formatting numbers as text, splitting semicolon
''' lists, looking up antennas and their TX/RX elements by Id, and allocating and inserting Id-keyed
''' items. NewId and AddItemToThisArrayList together let callers add an item with the lowest free Id
''' while keeping a list sorted by Id.
''' </summary>
Module Utility
    ''' <summary>
    ''' Rounds V to 0–4 decimals with CLng, which rounds halves to even (V=3.14159 with 2 gives
    ''' "3.14"). Any other Ndecimal, or an overflow caught by On Error, returns V unrounded. Commas
    ''' are replaced with dots, so culture decimal separators always come out as ".".
    ''' </summary>
    Public Function LimitedText(ByVal Ndecimal As Integer, ByVal V As Single) As String
        Dim Risult As Single = V
        Dim X As Integer
        On Error GoTo L0
        Select Case Ndecimal
            Case 0
                Risult = CLng(V)
            Case 1
                Risult = CLng(V * 10) / 10
            Case 2
                Risult = CLng(V * 100) / 100
            Case 3
                Risult = CLng(V * 1000) / 1000
            Case 4
                Risult = CLng(V * 10000) / 10000
        End Select
L0:
        LimitedText = Risult
        For X = 1 To Len(LimitedText)
            If Mid(LimitedText, X, 1) = "," Then
                Mid(LimitedText, X, 1) = "."
            End If
        Next

    End Function

    ''' <summary>
    ''' Splits on ";": "a;;b" gives a, "", b, while a trailing ";" adds no empty item and an empty
    ''' Str yields an empty list.
    ''' </summary>
    Public Sub ParserString(ByVal Str As String, ByRef StrCollection As ArrayList)
        StrCollection.Clear()
        Dim X As Integer
        Dim StartIndex As Integer = 1
        For X = 1 To Len(Str)
            If Mid(Str, X, 1) = ";" Then
                StrCollection.Add(Mid(Str, StartIndex, X - StartIndex))
                StartIndex = X + 1
            Else
                If X = Len(Str) Then
                    StrCollection.Add(Mid(Str, StartIndex, X - StartIndex + 1))

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True when found; the ByRef output gets the last match and is left untouched when
    ''' nothing matches.
    ''' </summary>
    Public Function GetAntenna(ByVal Antennas As ArrayList, ByVal Id As Integer, ByRef Antenna As GPR_SYSTEM_Antenna) As Boolean
        GetAntenna = False
        Dim X As Integer
        For X = 0 To Antennas.Count - 1
            If Antennas(X).Id = Id Then
                Antenna = Antennas(X)
                GetAntenna = True
            End If
        Next
    End Function

    Public Function GetTx(ByVal Antenna As GPR_SYSTEM_Antenna, ByVal Id As Integer, ByRef Tx As GPR_SYSTEM_RTX) As Boolean
        GetTx = False
        Dim X As Integer
        For X = 0 To Antenna.MyTx.Count - 1
            If Antenna.MyTx(X).Id = Id Then
                Tx = Antenna.MyTx(X)
                GetTx = True
            End If
        Next
    End Function

    Public Function GetRx(ByVal Antenna As GPR_SYSTEM_Antenna, ByVal Id As Integer, ByRef Rx As GPR_SYSTEM_RTX) As Boolean
        GetRx = False
        Dim X As Integer
        For X = 0 To Antenna.MyRx.Count - 1
            If Antenna.MyRx(X).Id = Id Then
                Rx = Antenna.MyRx(X)
                GetRx = True
            End If
        Next
    End Function

    ''' <summary>
    ''' Restarts the scan after each hit, so ids {1,2,4} give 3 and an empty list gives 1.
    ''' </summary>
    Public Function NewId(ByVal DataCollection As ArrayList) As Integer

        Dim Finded As Boolean = False
        Dim I As Integer

        NewId = 1
        Finded = True
        Do While Finded = True
            Finded = False
            For I = 0 To DataCollection.Count - 1
                Finded = Finded Or (DataCollection(I).Id = NewId)
            Next
            If Finded = True Then NewId = NewId + 1
        Loop
    End Function

    ''' <summary>
    ''' Rebuilds the list through a 1-based Collection, inserting Obj before the first item with a
    ''' larger or equal Id. Example: ids 1,3 plus 2 stop at position 2 and give 1,2,3. The list is
    ''' assumed already sorted by Id.
    ''' </summary>
    Public Sub AddItemToThisArrayList(ByVal Obj As Object, ByRef ObjList As ArrayList)
        Dim X As Integer
        Dim ThisArrayList As New Collection
        ThisArrayList.Clear()
        For X = 0 To ObjList.Count - 1
            ThisArrayList.Add(ObjList(X))
        Next
        If ThisArrayList.Count = 0 Then
            ThisArrayList.Add(Obj)
        Else
            If Obj.Id > ThisArrayList(ThisArrayList.Count).Id Then
                ThisArrayList.Add(Obj)
            Else
                X = 1
                Do While Obj.Id > ThisArrayList(X).Id
                    X = X + 1
                Loop
                ThisArrayList.Add(Obj, , X)
            End If
        End If
        ObjList.Clear()
        For X = 1 To ThisArrayList.Count
            ObjList.Add(ThisArrayList(X))
        Next
    End Sub

End Module
