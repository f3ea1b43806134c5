Option Strict On
Option Explicit On
' Programmweite Werte
Module ModGlobal

    ' Englische Kultur zum Einlesen der Zahlen mit Dezimalpunkt, unabhängig von der Thread-Kultur
    Public ReadOnly gCuEN As New CultureInfo("en-US")

End Module
