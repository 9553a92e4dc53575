Imports System.Reflection

Namespace Globals

    ''' <summary>
    ''' The shared helpers of a Lorbeto Windows program.
    ''' </summary>
    Public Module modGlobals

        Public cSettings As New clsSettings
        Public cSettingsW As New clsSettingsW
        Public cUIFont As New clsUIFont
        Public cFile As New clsFile
        Public cFormSubs As New clsFormSubs
        Public cXML As New clsXML
        Public cText As New clsText

        ''' <summary>
        ''' The program's name: yGrid for yGrid.exe.
        ''' </summary>
        Public ExeRoot As String = IO.Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0))

        ''' <summary>
        ''' The same log object as LibLorbeto's.
        ''' </summary>
        Public ReadOnly Property cLog As LibLorbeto.Globals.clsLog
            Get
                Return LibLorbeto.Globals.modGlobals.cLog
            End Get
        End Property

        ''' <summary>
        ''' Logs the error and shows it to the user.
        ''' </summary>
        Public Sub LogAndShow(ex As Exception, Method As MethodBase)
            cLog.AddAction(ex, Method)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Sub

    End Module

    Public Class clsUIFont
        ''' <summary>
        ''' The overlays' font; never Nothing.
        ''' </summary>
        Public UIFont As Font = SystemFonts.DefaultFont
    End Class

    Public Class clsFile
        ''' <summary>
        ''' Opens a file or address with the program the system has for it: through the shell on
        ''' Windows, through xdg-open elsewhere (Mono's shell runs the file itself).
        ''' </summary>
        Public Sub RunFile(Path As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & Path & """")
            Else
                Process.Start(New ProcessStartInfo(Path) With {.UseShellExecute = True})
            End If
        End Sub
    End Class

    Public Class clsFormSubs
        ''' <summary>
        ''' Called from a mouse press: the form follows the mouse until the left button is let go.
        ''' </summary>
        Public Sub StartMove(Form As Form)
            Dim StartCursor As Point = Cursor.Position
            Dim StartLocation As Point = Form.Location
            Do While Control.MouseButtons = MouseButtons.Left
                Form.Location = New Point(StartLocation.X + Cursor.Position.X - StartCursor.X, StartLocation.Y + Cursor.Position.Y - StartCursor.Y)
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End Sub
    End Class

    Public Class clsXML
        ''' <summary>
        ''' The text after the first StartTag up to the first EndTag after it, neither included; to
        ''' the end where no EndTag follows; empty where StartTag is missing.
        ''' </summary>
        Public Function ExtractBetweenTags(Text As String, StartTag As String, EndTag As String) As String
            Dim StartPos As Integer = Text.IndexOf(StartTag, StringComparison.Ordinal)
            If StartPos < 0 Then Return ""
            StartPos += StartTag.Length
            Dim EndPos As Integer = Text.IndexOf(EndTag, StartPos, StringComparison.Ordinal)
            If EndPos < 0 Then Return Text.Substring(StartPos)
            Return Text.Substring(StartPos, EndPos - StartPos)
        End Function
    End Class

    Public Class clsText
        ''' <summary>
        ''' The first letter in capitals and the rest in small letters: "WATKINS GLEN" gives
        ''' "Watkins glen".
        ''' </summary>
        Public Function SentenceCase(Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return ""
            Return Text.Substring(0, 1).ToUpper & Text.Substring(1).ToLower
        End Function
    End Class

End Namespace
