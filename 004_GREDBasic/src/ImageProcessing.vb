''' <summary>
''' Applies a sparse 2-D weighted kernel to a grid stored column by column with 1-based indexing.
''' Each output cell is the sum of its neighbours at (IdSweep, IdSample) offsets times the weights
''' in Value. Compute divides the weights by the square root of their absolute sum. SaveMacro writes
''' the weights multiplied back by that factor, and LoadMacro reads them and normalises again.
''' </summary>
Public Class ImageProcessing

    Public NCells As Integer, SumValue As Single

    Public IdSweep(256) As Integer, IdSample(256) As Integer, Value(256) As Single
    Public MyArray() As Single

    Public Sub Exe(ByVal CampX As Integer, ByVal CampY As Integer, ByRef Array() As Single)
        Dim ix As Integer, iy As Integer, ixl As Integer, iyl As Integer, IndexS As Integer, I As Integer
        Dim XCell As Integer
        Dim NV As Integer = CampX * CampY
        ' MyArray keeps a copy of the input, so every output sums original values rather than
        ' cells already overwritten in this pass.
        ReDim MyArray(NV)
        For I = 1 To NV
            MyArray(I) = Array(I)
        Next I
        XCell = 0
        For ix = 1 To CampX
            For iy = 1 To CampY
                XCell = XCell + 1
                Array(XCell) = 0
                For I = 1 To NCells
                    ixl = iy + IdSample(I)
                    iyl = ix + IdSweep(I)
                    ' For example, with CampY=100, cell ix=2, iy=5 and offsets IdSweep=1,
                    ' IdSample=-1: ixl=4, iyl=3, so IndexS=(3-1)*100+4=204. Offsets that fall
                    ' outside the grid are skipped.
                    IndexS = (iyl - 1) * CampY + ixl
                    If ixl > 0 And ixl <= CampY And iyl > 0 And iyl <= CampX Then
                        Array(XCell) = Array(XCell) + MyArray(IndexS) * Value(I)
                    End If
                Next I
            Next iy
        Next ix
    End Sub

    Public Sub Compute()
        Dim I As Integer
        SumValue = 0
        For I = 1 To NCells
            SumValue = SumValue + Math.Abs(Value(I))
        Next I
        ' For example, weights 2, -3 and 4 give an absolute sum of 9 and a divisor of 3.
        SumValue = Math.Sqrt(SumValue)
        For I = 1 To NCells
            Value(I) = Value(I) / SumValue
        Next I
    End Sub

    Public Sub SaveMacro(ByVal FileNUmber As Integer)
        Dim i As Integer
        WriteLine(FileNUmber, NCells)
        For i = 1 To NCells
            WriteLine(FileNUmber, IdSweep(i), IdSample(i), Value(i) * SumValue)
        Next
    End Sub

    Public Sub LoadMacro(ByVal FileNUmber As Integer)
        Dim i As Integer
        Input(FileNUmber, NCells)
        For i = 1 To NCells
            Input(FileNUmber, IdSweep(i))
            Input(FileNUmber, IdSample(i))
            Input(FileNUmber, Value(i))
        Next
        Compute()
    End Sub

End Class
