' Splits the SessionInfo section of a YAML document into sessions, stores them keyed by their
' order in that section and tracks the current, qualifying and race sessions. ReadFromYaml reuses
' a session already stored under the same key and re-parses it in place, so objects held
' elsewhere, such as CurrentSession, see the new data. colSessions is empty until a read, so
' SetCurrent only finds sessions after one. Clear resets everything to blank sessions and -1.
Imports LibLorbetoWin.Globals

Public Class clsSessionInfo

    ''' <summary>
    ''' Keyed by the session's ordinal as text ("0", "1", ...), which is counted in ReadFromYaml.
    ''' </summary>
    Public colSessions As New LibLorbeto.clsCollection(Of clsSession)

    Public CurrentSession As New clsSession
    ''' <summary>
    ''' -1 means no current session, and PrevSession treats it like 0.
    ''' </summary>
    Public CurrentSessionNum As Integer = -1

    Public QualySession As New clsSession
    Public RaceSession As New clsSession

    Public RawYaml As String = ""

    Public Sub Clear()
        colSessions.Clear()

        CurrentSession = New clsSession
        CurrentSessionNum = -1

        QualySession = New clsSession
        RaceSession = New clsSession

        RawYaml = ""
    End Sub

    ''' <summary>
    ''' Returns the session one before the current number by index. When the current number is 0 or
    ''' -1, or the lookup throws, it returns a blank session.
    ''' </summary>
    Public Function PrevSession() As clsSession
        Try
            If CurrentSessionNum > 0 Then
                Return colSessions.ByIndex(CurrentSessionNum - 1)
            Else
                Return New clsSession
            End If
        Catch ex As Exception
            Return New clsSession
        End Try
    End Function

    ''' <summary>
    ''' On a missing key or an error it resets to a blank session and -1, so CurrentSession does not
    ''' keep pointing at the previous selection.
    ''' </summary>
    Public Function SetCurrent(ByVal SessionNum As Integer) As Boolean
        Try
            If colSessions.Contains(SessionNum.ToString) Then
                CurrentSession = colSessions.ByKey(SessionNum.ToString)
                CurrentSessionNum = SessionNum
                Return True
            Else
                CurrentSession = New clsSession
                CurrentSessionNum = -1
                Return False
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            CurrentSession = New clsSession
            CurrentSessionNum = -1
            Return False
        End Try
    End Function

    Public Function ReadFromYaml(ByVal YAML As String) As Boolean
        Try
            QualySession = New clsSession
            RaceSession = New clsSession

            RawYaml = YAML
            ' Only the text from "SessionInfo:" up to the first blank line is parsed.
            YAML = cXML.ExtractBetweenTags(YAML, "SessionInfo:", vbLf + vbLf)

            ' Pieces without "SessionType", such as the text before the first marker, are skipped
            ' and do not advance the counter.
            Dim arrYaml() As String = Split(YAML, " - SessionNum:")

            Dim oSession As clsSession
            Dim SessionNum As Integer = 0
            Dim Exists As Boolean
            For Each SessionYAML In arrYaml
                If SessionYAML.Contains("SessionType") Then
                    Exists = False
                    If colSessions.Contains(SessionNum.ToString) Then
                        oSession = colSessions(SessionNum.ToString)
                        Exists = True
                    Else
                        oSession = New clsSession
                    End If

                    Try
                        ' The marker that Split removed is put back as "SessionNum:", because
                        ' clsSession.ReadFromYaml cuts its block starting at that tag.
                        If oSession.ReadFromYaml("SessionNum:" + SessionYAML) Then
                            ' If several sessions share a type, the last one in the list wins.
                            ' Both sessions were reset at the top of this method.
                            If oSession.Type = SessionType.Qualy Then
                                QualySession = oSession
                            ElseIf oSession.Type = SessionType.Race Then
                                RaceSession = oSession
                            End If

                            Try
                                If Not Exists Then
                                    colSessions.Add(oSession, SessionNum.ToString)
                                End If
                            Catch ex As Exception
                                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
                            End Try
                        End If
                    Catch ex As Exception
                        cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
                    End Try

                    ' The key counts the pieces that contain SessionType, so the third such block
                    ' gets key "2" whatever number its SessionNum line holds. It advances even
                    ' when parsing fails.
                    SessionNum += 1
                End If
            Next

            Return True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function
End Class
