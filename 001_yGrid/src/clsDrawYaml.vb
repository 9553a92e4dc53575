''' <summary>
''' Passes its name, background colour and header row unchanged to the base window.
''' </summary>
Public Class clsDrawYaml : Inherits LibLorbetoWin.frmWindow

    Sub New(ByVal FormName As String, ByVal BGColor As Drawing.Color, ByVal HeaderRow() As String)
        MyBase.New(FormName, BGColor, HeaderRow)
    End Sub


End Class
