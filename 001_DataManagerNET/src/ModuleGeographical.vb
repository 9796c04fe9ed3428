Module ModuleGeographical
    'Set of functions to initialize,create, to update and control Tracking System Device Module

    Private MyLastMarker As New Marker

    ''' <summary>
    ''' TLastSweep is not reset here.
    ''' </summary>
    Public Sub InitDefault()
        'Subroutine per l'inizializzazione del Tracking System Device: 'Timestamp' assoluto in secondi, X,Y e Z UTM del primo Marker attivo

        MyLastMarker.Time = 0
        MyLastMarker.XH = 0
        MyLastMarker.YH = 0
        MyLastMarker.ZH = 0

    End Sub

    Dim TLastSweep As Double = 0
    Public Sub UpdateLastMarker(ByVal TimeStamp As Double, ByVal XUTM As Double, ByVal YUTM As Double, ByVal ZUTM As Double)
        'Subroutine per l'aggiornamnto dell'ultimo del tracking System di acquisizione a seguito di un nuovo timestamp, X,Y e Z UTM del nuovo primo Marker attivo
        MyLastMarker.Time = TimeStamp
        MyLastMarker.XH = XUTM
        MyLastMarker.YH = YUTM
        MyLastMarker.ZH = ZUTM
        TLastSweep = TimeStamp
    End Sub
    ''' <summary>
    ''' Position-only update, stamped 0.00001 after the last timestamped one: 100 becomes 100.00001.
    ''' Repeated calls all get the same time.
    ''' </summary>
    Public Sub UpdateLastMarker(ByVal XUTM As Double, ByVal YUTM As Double, ByVal ZUTM As Double)

        MyLastMarker.XH = XUTM
        MyLastMarker.YH = YUTM
        MyLastMarker.ZH = ZUTM
        MyLastMarker.Time = TLastSweep + 0.00001
    End Sub

    Public Sub GetLastMarker(ByRef TimeStamp As Double, ByRef XUTM As Double, ByRef YUTM As Double, ByRef ZUTM As Double)
        'Subroutine che ritorna il marker istantaneo (Timestamp, XH UTM, YH UTM, ZH UTM) passato al DataManager
        TimeStamp = MyLastMarker.Time
        XUTM = MyLastMarker.XH
        YUTM = MyLastMarker.YH
        ZUTM = MyLastMarker.ZH
    End Sub

End Module
