''' <summary>
''' Holds one car's standing in a session; every field starts at -1, so a missing entry reads as no
''' position, and all fields except QualiPosition are text that callers convert when comparing as
''' numbers.
''' </summary>
Public Class clsPosition
    Public QualiPosition As Integer = -1
    Public Position As String = "-1"
    Public ClassPosition As String = "-1"
    Public CarIdx As String = "-1"
    Public CurrentLap As String = "-1"
    Public CurrentTime As String = "-1"
    Public FastestLap As String = "-1"
    Public FastestTime As String = "-1"
    Public LastTime As String = "-1"
    Public LapsLed As String = "-1"
    Public CarClassEstLapTime As String = "-1"
    Public LapsComplete As String = "-1"
    Public JokerLapsComplete As String = "-1"
    Public LapsDriven As String = "-1"
    Public Incidents As String = "-1"
    Public ReasonOutId As String = "-1"
    Public ReasonOutStr As String = "-1"

    Public Sub New()

    End Sub

End Class
