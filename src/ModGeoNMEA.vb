Option Strict On
Option Explicit On
' Gab des zwei Punkten zurück, ob zwischen die Entfernung zwischen Startpunkt
'   unt eigentlicher Punkt grösser als der Geschwindigkeitsgrenzwert, ob
' die Höhendifferenz beim errechnen berücksichtig wird und welche Entfernung in Meter.
' Optional gibt  die Zeitdifferenz zwischen den Messungen  
Public Module ModGeoNMEA

#Region "Funktion, Unterprogramm"

    Public Function IsMoving(ByVal psLastPtLon As String, ByVal psPtLon As String,
     ByVal psLastPtLat As String, ByVal psPtLat As String,
     ByVal psLastPtHeight As String, ByVal psPtHeight As String,
     ByVal pdLastPtDateTime As Date, ByVal pdPtDateTime As Date,
     ByVal pnSpeedLimit As Long,
     ByRef pdblDistance As Double,
     ByRef pnPtDiffSeconds As Long,
     ByRef pnSpeed As Long) As Boolean

        ' Prüfen ob es sich bei dem zweiten bis letzten Punkt um Bewegung 
        ' handelt oder nicht

        Dim bMov As Boolean

        bMov = False

        ' Only latitude and longitude are compared, as text, so a height change alone counts as no
        ' movement. This early return leaves the three ByRef outputs as the caller passed them.
        If psPtLat = psLastPtLat And psPtLon = psLastPtLon Then Return bMov


        ' Deklaration
        Dim adblLastPtLon As Double
        Dim adblPtLon As Double
        Dim adblLastPtLat As Double
        Dim adblPtLat As Double

        Dim adblLastPtHeight As Double
        Dim adblPtHeight As Double

        Dim anPtDiff As Long
        Dim adblDistanz As Double

        Dim adblSpeed As Double


        ' Format der Devizentrennung überprüfen und berichtigen
        adblLastPtLon = Convert.ToDouble(psLastPtLon, gCuEN)
        ' The strings are parsed with gCuEN, not the thread culture.
        adblPtLon = Convert.ToDouble(psPtLon, gCuEN)

        adblLastPtLat = Convert.ToDouble(psLastPtLat, gCuEN)
        adblPtLat = Convert.ToDouble(psPtLat, gCuEN)

        adblLastPtHeight = Convert.ToDouble(psLastPtHeight, gCuEN)
        adblPtHeight = Convert.ToDouble(psPtHeight, gCuEN)


        ' Errechnen ob es Bewegung zw. Grenzwert bei Zeitdifferenz ist

        ' --- Entfernung errechnen -------

        ' adblDistanz = Entfernung in Meter
        adblDistanz = CalcDistance(adblLastPtLon, adblPtLon,
         adblLastPtLat, adblPtLat,
         adblLastPtHeight, adblPtHeight)

        ' The distance is in kilometres, as CalcSpeed expects. Rounding to three decimals keeps
        ' whole metres.
        pdblDistance = adblDistanz

        ' anPtDiff = Zeitdifferenz in Sekunden
        anPtDiff = DateDiff(DateInterval.Second,
         pdLastPtDateTime, pdPtDateTime)

        pnPtDiffSeconds = anPtDiff


        ' --- Geschwindigkeit Errechnen ---
        '     - Km pro Stunde -

        adblSpeed = CalcSpeed(anPtDiff, adblDistanz)
        pnSpeed = CLng(adblSpeed)


        ' --- Prüfung ob Geschwindigkeit unter dem Limit ---
        If adblSpeed >= pnSpeedLimit Then
            bMov = True
        End If

        Return bMov

    End Function


    Private Function CalcDistance(ByVal pdblLon1 As Double, ByVal pdblLon2 As Double,
     ByVal pdblLat1 As Double, ByVal pdblLat2 As Double,
     ByVal pdblHeight1 As Double, ByVal pdblHeight2 As Double) As Double
        ' Kalkulieren der Distanz zwischen 2 Punkten

        Dim adblLonDistance As Double
        Dim adblLatDistance As Double

        ' Calculate Longitude distance
        adblLonDistance = CalcLonDist(pdblLon1, pdblLon2,
         pdblLat1, pdblLat2)

        ' Calculate Latitude distance
        adblLatDistance = CalcLatDist(pdblLat1, pdblLat2)

        ' Totaldistance = squar( (lat km )^2 + (lon km )^2 )
        Dim adblTotalDist As Double
        adblTotalDist = CalcTotalDistance(adblLonDistance, adblLatDistance)

        ' Höhe und Distanz mit einmischen
        Dim adblHeightDist As Double

        ' Heights are taken as metres and turned into kilometres, so they can be combined with the
        ' horizontal distance.
        If pdblHeight1 > pdblHeight2 Then
            ' Höhendifferenz in Kilometer
            adblHeightDist = (pdblHeight1 - pdblHeight2) / 1000
        Else
            ' Höhendifferenz in Kilometer
            adblHeightDist = (pdblHeight2 - pdblHeight1) / 1000
        End If

        ' Falls <0
        If adblHeightDist < 0 Then
            adblHeightDist *= -1
        End If


        ' in -m- und runden
        Dim adblRet As Double

        adblRet = adblTotalDist
        ' Height is mixed in only when the horizontal distance exceeds 0.05 km, that is 50 m.
        If adblHeightDist > 0 And adblTotalDist > 0.05 Then
            adblRet = CalcTotalDistance(adblTotalDist, adblHeightDist)
        End If

        Return (Math.Round(adblRet, 3))

    End Function


    Private Function CalcLonDist(ByVal pdblLon1 As Double, ByVal pdblLon2 As Double,
     ByVal pdblLat1 As Double, ByVal pdblLat2 As Double) As Double

        ' Longitudinal distance calculation: 1 degree of longitude = 111.3km*cos(lat)
        Dim adblLonDistance As Double

        ' 0.0174532925 converts the mean latitude from degrees to radians for Math.Cos.
        adblLonDistance = ((pdblLat1 + pdblLat2) / 2.0#) * 0.0174532925

        ' The sign follows the argument order; it drops out when squared in CalcTotalDistance.
        adblLonDistance = 111.3 * Math.Cos(adblLonDistance) * (pdblLon1 - pdblLon2)

        Return (Math.Round(adblLonDistance, 10))

    End Function


    Private Function CalcLatDist(ByVal pdblLat1 As Double, ByVal pdblLat2 As Double) As Double

        ' Latitudinal distance calculation:  1 degree of latitude = 111.3km
        Dim adblLatDistance As Double

        ' Example: 48.00 to 48.01 degrees gives 0.01 * 111.3 = 1.113 km.
        adblLatDistance = 111.3 * (pdblLat1 - pdblLat2)

        Return (Math.Round(adblLatDistance, 10))

    End Function


    Private Function CalcTotalDistance(ByVal pdblLonDist As Double,
     ByVal pdblLatDist As Double) As Double

        Dim adblLonDist2 As Double
        Dim adblLatDist2 As Double
        Dim adblTotalDistance As Double

        adblLonDist2 = pdblLonDist * pdblLonDist
        adblLatDist2 = pdblLatDist * pdblLatDist

        adblTotalDistance = Math.Sqrt(adblLonDist2 + adblLatDist2)

        Return (Math.Round(adblTotalDistance, 5))

    End Function


    Private Function CalcSpeed(ByVal pnTime As Long, ByVal pdblDistance As Double) As Double
        ' Errechnen der Durchschnittsgeschwindigkeit,
        ' die eine Person für eine Strecke vorsichgeht zwischen
        ' den Punkten

        ' pdblDistance     - in Kilometer
        ' pnTime 		   - in Sekunden

        Dim adblSpeed As Double = 0.0#

        ' 60 / pnTime * 60 equals 3600 / pnTime, so both branches give km/h. Example: 0.5 km in 30
        ' s gives 60 / 30 * 60 * 0.5 = 60 km/h. From 3600 s on, the speed stays 0, so the point
        ' never counts as moving. At 0 s it stays 0 too, instead of dividing by zero.
        If pnTime = 0 Then Return adblSpeed

        If pnTime < 60 Then
            ' max. speed is 60km / min
            adblSpeed = ((60 / pnTime) * 60 * pdblDistance)

        ElseIf pnTime < 3600 Then
            ' max sepeed is 60 km / h 
            adblSpeed = ((3600 / pnTime) * pdblDistance)

        End If

        Return (adblSpeed)

    End Function

#End Region

End Module
