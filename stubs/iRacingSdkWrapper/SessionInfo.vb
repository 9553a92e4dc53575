' Stand-in for iRacingSdkWrapper's SessionInfo (see SdkWrapper.vb): the simulator's session text.

Public Class SessionInfo

    Public ReadOnly Property RawYaml As String

    Public Sub New(Yaml As String)
        RawYaml = Yaml.Replace(vbCr, "")
    End Sub

    ''' <summary>
    ''' Walks the keys of a query such as "WeekendInfo:SessionID:" down the indented text and
    ''' answers the last key's value; Nothing where a key is missing.
    ''' </summary>
    Public Function GetValue(Query As String) As String
        Dim Keys() As String = Query.Split({":"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Depth As Integer = 0
        Dim Indent As Integer = -1
        For Each Line As String In RawYaml.Split(ControlChars.Lf)
            Dim Trimmed As String = Line.TrimStart()
            If Trimmed.Length = 0 Then Continue For
            Dim LineIndent As Integer = Line.Length - Trimmed.Length
            ' Back at or above the found key's indent: its section ended without the next key.
            If Depth > 0 AndAlso LineIndent <= Indent Then Return Nothing
            If Trimmed.StartsWith(Keys(Depth) & ":") Then
                If Depth = Keys.Length - 1 Then Return Trimmed.Substring(Keys(Depth).Length + 1).Trim
                Depth += 1
                Indent = LineIndent
            End If
        Next
        Return Nothing
    End Function

End Class
