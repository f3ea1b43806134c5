Option Strict On
Option Explicit On
' Beispiel: liest Punkte "lon lat height time" von der Standardeingabe und gibt
' für jeden Punkt nach dem ersten das Ergebnis von IsMoving mit dem Punkt davor aus.
' Erstes Argument: Geschwindigkeitsgrenzwert in km/h
Module ModExample

    Sub Main(ByVal psArgs() As String)

        Dim anSpeedLimit As Long = CLng(psArgs(0))
        Dim asLastPt() As String = Nothing
        Dim asLine As String = Console.ReadLine()

        Do While asLine IsNot Nothing
            Dim asPt() As String = asLine.Split(" "c, StringSplitOptions.RemoveEmptyEntries)

            If asLastPt IsNot Nothing Then
                Dim adblDistance As Double = 0
                Dim anPtDiffSeconds As Long = 0
                Dim anSpeed As Long = 0
                Dim abMov As Boolean = IsMoving(asLastPt(0), asPt(0), asLastPt(1), asPt(1),
                 asLastPt(2), asPt(2), Date.Parse(asLastPt(3)), Date.Parse(asPt(3)),
                 anSpeedLimit, adblDistance, anPtDiffSeconds, anSpeed)

                Console.WriteLine("{0} {1} km {2} s {3} km/h", abMov, adblDistance, anPtDiffSeconds, anSpeed)
            End If

            asLastPt = asPt
            asLine = Console.ReadLine()
        Loop

    End Sub

End Module
