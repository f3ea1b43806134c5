Option Strict On
Option Explicit On
' Tests für IsMoving: vom Punkt lon 11.5000, lat 48.0000, Höhe 500 m um 10:00:00
' zum angegebenen Punkt auf gleicher Länge.
' xunit verlangt eine Klasse mit öffentlichem Konstruktor, kein Module.
Public Class GeoNMEATests

    Private Function CallIsMoving(ByVal psPtLat As String, ByVal psPtHeight As String,
     ByVal pnSeconds As Long, ByVal pnSpeedLimit As Long,
     ByRef pdblDistance As Double, ByRef pnPtDiffSeconds As Long, ByRef pnSpeed As Long) As Boolean

        Dim adStart As Date = #5/1/2026 10:00:00 AM#

        Return IsMoving("11.5000", "11.5000", "48.0000", psPtLat, "500", psPtHeight,
         adStart, adStart.AddSeconds(pnSeconds), pnSpeedLimit,
         pdblDistance, pnPtDiffSeconds, pnSpeed)

    End Function


    <Fact>
    Sub IsMoving_AboveLimit_ReturnsTrueWithDistanceSecondsAndSpeed()
        Dim adblDistance As Double
        Dim anPtDiffSeconds As Long
        Dim anSpeed As Long

        ' 0.01 Grad Breite = 1.113 km in 60 s = 66.78 km/h
        Assert.True(CallIsMoving("48.0100", "500", 60, 50, adblDistance, anPtDiffSeconds, anSpeed))
        Assert.Equal(1.113, adblDistance)
        Assert.Equal(60L, anPtDiffSeconds)
        Assert.Equal(67L, anSpeed)
    End Sub


    <Fact>
    Sub IsMoving_SameLatLonText_ReturnsFalseAndLeavesValues()
        Dim adblDistance As Double = -1
        Dim anPtDiffSeconds As Long = -1
        Dim anSpeed As Long = -1

        Assert.False(CallIsMoving("48.0000", "900", 60, 0, adblDistance, anPtDiffSeconds, anSpeed))
        Assert.Equal(-1.0, adblDistance)
        Assert.Equal(-1L, anPtDiffSeconds)
        Assert.Equal(-1L, anSpeed)
    End Sub


    ' 100 m Höhe zählen erst ab 50 m waagrechter Entfernung
    <Theory>
    <InlineData("48.0004", 0.045)>
    <InlineData("48.0010", 0.15)>
    Sub IsMoving_HeightOnlyPast50m(ByVal psPtLat As String, ByVal pdblExpected As Double)
        Dim adblDistance As Double

        CallIsMoving(psPtLat, "600", 60, 0, adblDistance, 0, 0)
        Assert.Equal(pdblExpected, adblDistance)
    End Sub


    <Fact>
    Sub IsMoving_UnderLimit_ReturnsFalse()
        Dim anSpeed As Long

        ' 66.78 km/h liegt unter 67, auch wenn die gerundete Geschwindigkeit 67 ist
        Assert.False(CallIsMoving("48.0100", "500", 60, 67, 0, 0, anSpeed))
        Assert.Equal(67L, anSpeed)
    End Sub


    ' Unter 60 s und unter 3600 s in km/h, bei 0 s und ab 3600 s Geschwindigkeit 0
    <Theory>
    <InlineData(0, 0)>
    <InlineData(30, 134)>
    <InlineData(3600, 0)>
    Sub IsMoving_SpeedByTimeSpan(ByVal pnSeconds As Long, ByVal pnExpected As Long)
        Dim anSpeed As Long

        CallIsMoving("48.0100", "500", pnSeconds, 1, 0, 0, anSpeed)
        Assert.Equal(pnExpected, anSpeed)
    End Sub


    <Fact>
    Sub IsMoving_GermanThreadCulture_ParsesDecimalPoint()
        Dim aCuOld As CultureInfo = CultureInfo.CurrentCulture
        Dim adblDistance As Double

        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Try
            Assert.True(CallIsMoving("48.0100", "500", 60, 50, adblDistance, 0, 0))
            Assert.Equal(1.113, adblDistance)
        Finally
            CultureInfo.CurrentCulture = aCuOld
        End Try
    End Sub

End Class
