''' <summary>
''' Holds no state or behaviour beyond a parameterless constructor.
''' </summary>
Public Class clsRadio

    Public Sub New()

    End Sub

End Class
