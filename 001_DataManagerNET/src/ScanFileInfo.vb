Public Class ScanFileInfo
    'classe che contiene le informazioni necesarie del file di Scan

    'Nome del file
    Public FileName As String

    'Indice dello Scan
    Public IdSwath As Integer
    ''' <summary>
    ''' Id Riferito alla Tabella Scan
    ''' </summary>
    Public IdScan As Integer

    'Tipo di dato: processing step+1 (0=dato grezzo)
    Public DataType As Integer

    'Numero di canali
    Public NChannels As Integer

    'Vettore che contiene il numero di scans per ogni canale
    Public nSamplers() As Integer

    ' Per Ogni Canale il minmo ID Sweep Memorizzato
    Public IdSweepMin() As Integer

    ' Per Ogni Canale il Massimo ID Sweep Memorizzato
    Public IDSweepMax() As Integer

    Public Sub Init(Dxi_in As DXI_In)

        FileName = Dxi_in.FileName

        NChannels = Dxi_in.nChannels

        ' Two processing steps give DataType 3; CheckData matches Data_Type against this value
        ' exactly.
        DataType = (Dxi_in.ProcessingSteps.Count + 1)
        IdScan = Dxi_in.IDScan
        IdSwath = Dxi_in.IdSwath

        ' Upper bound is NChannels, so each array holds NChannels+1 slots; channels use
        ' 1..NChannels and slot 0 stays at zero.
        ReDim IdSweepMin(NChannels), IDSweepMax(NChannels), nSamplers(NChannels)

        For i = 1 To NChannels
            IdSweepMin(i) = Dxi_in.IdSweepMin(i)
            IDSweepMax(i) = Dxi_in.IdSweepMax(i)
            nSamplers(i) = Dxi_in.nSamplers(i)
        Next


    End Sub

    Public Function CheckData(Id_Swath As Integer, Data_Type As Integer, Id_Channel As Integer, ByRef Id_Sweep_Min As Integer, ByRef Id_Sweep_Max As Integer) As Boolean
        ''' <summary>
        ''' Verifica se le informazioni contenute in Dxi_Request sono contenute nelle info sul file
        ''' </summary>
        ''' <param name="Id_Swath">Indice dello Scan</param>
        ''' <param name="Data_Type">Data_Type: 0= Grezzi, 1= primo data type di processing, 2= Secondo,.....</param>
        ''' <param name="Id_Channel">Indice del canale</param>
        ''' <param name="Id_Sweep_Min">Sweep iniziale richiesto</param>
        ''' <param name="Id_Sweep_Max">Sweep Finale richiesto</param>
        ''' <returns>Ritorna True se le informazioni rischieste  sono contenute nel file </returns>

        CheckData = False

        If Me.IdSwath = Id_Swath And Data_Type = Me.DataType Then

            ' True on any overlap, even partial: a file holding sweeps 10..20 matches a request
            ' for 15..30 but not 21..30. Id_Channel must be within 0..NChannels or the lookup
            ' throws.
            If (Id_Sweep_Min > Me.IDSweepMax(Id_Channel) Or Id_Sweep_Max < Me.IdSweepMin(Id_Channel)) Then

                CheckData = False

            Else
                Id_Sweep_Min = Math.Max(Id_Sweep_Min, Me.IdSweepMin(Id_Channel))
                Id_Sweep_Max = Math.Min(Id_Sweep_Max, Me.IDSweepMax(Id_Channel))
                CheckData = True

            End If

        End If

    End Function
End Class
