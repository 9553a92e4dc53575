Imports System.Globalization
Imports System.IO

Namespace Globals

    ''' <summary>
    ''' The program's settings: a plain text file of Key=Value lines, values written in the
    ''' invariant culture.
    ''' </summary>
    Public Class clsSettings
        Private mvarValues As New Dictionary(Of String, String)

        ''' <summary>
        ''' Replaces the settings held with those of the file; a missing file leaves none.
        ''' </summary>
        Public Sub LoadSettings(SettingsFile As String)
            mvarValues.Clear()
            If Not File.Exists(SettingsFile) Then Exit Sub
            For Each Line As String In File.ReadAllLines(SettingsFile)
                Dim Pair() As String = Line.Split({"="c}, 2)
                If Pair.Length = 2 Then mvarValues(Pair(0).Trim) = Pair(1)
            Next
        End Sub

        Public Sub SaveSettings(SettingsFile As String)
            File.WriteAllLines(SettingsFile, mvarValues.Select(Function(Pair) Pair.Key & "=" & Pair.Value))
        End Sub

        ''' <summary>
        ''' The value stored under Key, in the type of DefaultValue; DefaultValue where none is
        ''' stored or it doesn't convert.
        ''' </summary>
        Public Function sGet(Of T)(Key As String, DefaultValue As T) As T
            Try
                If mvarValues.ContainsKey(Key) Then Return CType(Convert.ChangeType(mvarValues(Key), GetType(T), CultureInfo.InvariantCulture), T)
            Catch ex As Exception
                LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
            Return DefaultValue
        End Function

        Public Sub sSet(Key As String, Value As Object)
            mvarValues(Key) = Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Sub

        Public Function IsSettingPresent(Key As String) As Boolean
            Return mvarValues.ContainsKey(Key)
        End Function
    End Class

    ''' <summary>
    ''' Keeps a window's place in cSettings under keys made from its name, such as
    ''' frmWarningWindowTop.
    ''' </summary>
    Public Class clsSettingsW

        Public Sub StoreWindowSettings(Name As String, Form As Form)
            modGlobals.cSettings.sSet(Name & "WindowTop", Form.Top)
            modGlobals.cSettings.sSet(Name & "WindowLeft", Form.Left)
            modGlobals.cSettings.sSet(Name & "WindowWidth", Form.Width)
            modGlobals.cSettings.sSet(Name & "WindowHeight", Form.Height)
        End Sub

        ''' <summary>
        ''' Puts the window back where it was stored, and to its stored size with RestoreSize.
        ''' </summary>
        Public Sub ReadWindowSettings(Name As String, Form As Form, RestoreSize As Boolean)
            Form.StartPosition = FormStartPosition.Manual
            Form.Location = New Point(modGlobals.cSettings.sGet(Name & "WindowLeft", Form.Left), modGlobals.cSettings.sGet(Name & "WindowTop", Form.Top))
            If RestoreSize Then Form.Size = New Size(modGlobals.cSettings.sGet(Name & "WindowWidth", Form.Width), modGlobals.cSettings.sGet(Name & "WindowHeight", Form.Height))
        End Sub

        Public Function IsSettingPresent(Key As String) As Boolean
            Return modGlobals.cSettings.IsSettingPresent(Key)
        End Function
    End Class

End Namespace
