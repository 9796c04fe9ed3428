Public Class Marker
    'Contiene tutte le informazioni geometriche, posizionali ed inerenti agli swheep di acquisizione che sono associate a ad un Marker

    Public Valid As Boolean = True 'Marker valido o meno
    Public value As Single 'generico valore associato al Marker
    Public Index As Integer
    Public Type, Descriptor As String 'Tipo e descrizione associati al marker


    Public Time As Double 'timestamp
    Public LongTime As Long 'timestamp sotto forma di long integer

    'Sistema di riferimento UTM associato al DataSet
    Public XH As Double = 0 'Coordinata UTM del Marker nel Sistema di Riferimento UTM
    Public YH As Double = 0 'Coordinata UTM del Marker nel Sistema di Riferimento UTM
    Public ZH As Double = 0 'Coordinata UTM del Marker nel Sistema di Riferimento UTM

    'Cartografia associata al DataSet
    Public Lat As Double 'Latitudine del Marker nella Proiezione WGS84
    Public Lon As Double 'Longitudine del Marker nella Proiezione WGS84
    Public Alt As Double 'Altitudine del Marker nella Proiezione WGS84
    Public ZoneUTM As Integer 'Zona UTM 
    Public HemisphereUTM As Integer 'Emisfero della Zona UTM: 1=Nord; -1=Sud;
    Public EastWest As String 'Coordinata per latitudine del Marker nella Proiezione WGS84 (W-Ovest; E-Est;)
    Public NorthSouth As String 'Coordinata per longitudine del Marker nella Proiezione WGS84 (N-Nord; S-Sud;)

    Public Xs As Single 'Coordinata curvilinea sulla traccia ossia distanza tra il marker ed il primo Marker del Dataset
    Public Depth As Single 'Profondita' del marker
    Public Alfa As Single
    Public CosAlfa As Single
    Public SinAlfa As Single


    'Informazioni sul Sweep associati al Marker stesso
    Public IdChannel As Integer 'id del canale associato al marker
    Public IdSweep As Integer 'sequential number of sweep in the dataset
    Public IdSample As Integer 'id del sample associato al marker


    'Stream Data Acquisition State
    Public DataAcquiring As Boolean = True 'Flag che indica che il file è ancora un file da assemblare in streaming
    'da usarsi per l'eventuale algoritmo degli spigoli arrotondati

    Public color As System.Drawing.Color

    ''' <summary>
    ''' Copies time, UTM and geographic position, Xs, Depth, IdSweep, Valid and DataAcquiring into
    ''' an existing Marker, which must not be Nothing. value, Index, Type, Descriptor, EastWest,
    ''' NorthSouth, Alfa, SinAlfa, CosAlfa, IdChannel, IdSample and color keep the target's own
    ''' values.
    ''' </summary>
    Public Sub CopyMeInto(ByRef Marker As Marker)
        'Subroutine che esegue la copia del marker attivo nella Marker mandata in ingresso a seconda delle geometria

        Marker.Time = Time
        Marker.LongTime = LongTime
        Marker.XH = XH
        Marker.YH = YH
        Marker.ZH = ZH
        Marker.Lat = Lat
        Marker.Lon = Lon
        Marker.Alt = Alt
        Marker.ZoneUTM = ZoneUTM
        Marker.HemisphereUTM = HemisphereUTM
        Marker.Xs = Xs
        Marker.Depth = Depth
        Marker.IdSweep = IdSweep
        Marker.Valid = Valid


        Marker.DataAcquiring = DataAcquiring

    End Sub
End Class
