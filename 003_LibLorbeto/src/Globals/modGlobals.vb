Imports System.IO
Imports System.Reflection

Namespace Globals

    ''' <summary>
    ''' This is the single log of the program; LibLorbetoWin's cLog property returns this same
    ''' object.
    ''' </summary>
    Public Module modGlobals
        Public cLog As New clsLog
    End Module

    ''' <summary>
    ''' The program's log: actions are kept in memory with their time, and WriteActionsToLog adds
    ''' those not yet written to the log file.
    ''' </summary>
    Public Class clsLog
        ''' <summary>
        ''' All entries stay in memory, so EntireLog can return those already written to the file as
        ''' well.
        ''' </summary>
        Private mvarActions As New List(Of String)
        ''' <summary>
        ''' The count of entries already appended to the file; entries before this index are not
        ''' written again.
        ''' </summary>
        Private mvarWritten As Integer = 0
        ''' <summary>
        ''' By default the file sits beside the program; OverrideLogFilename changes where later
        ''' writes go.
        ''' </summary>
        Private mvarLogFilename As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log.txt")

        Public ReadOnly Property CurrentLogFilename As String
            Get
                Return mvarLogFilename
            End Get
        End Property

        Public Sub OverrideLogFilename(NewFilename As String)
            mvarLogFilename = NewFilename
        End Sub

        ''' <summary>
        ''' WriteNow writes the log file at once, as at startup.
        ''' </summary>
        Public Sub AddAction(Action As String, Optional WriteNow As Boolean = False)
            SyncLock mvarActions
                ' The lock keeps adds and writes from different threads from interleaving; the
                ' time is written in 24-hour form.
                mvarActions.Add(Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & Action)
            End SyncLock
            ' The write comes after the lock is released; WriteActionsToLog takes the lock itself.
            If WriteNow Then WriteActionsToLog()
        End Sub

        Public Sub AddAction(Action As String, Method As MethodBase)
            AddAction(MethodName(Method) & ": " & Action)
        End Sub

        Public Sub AddAction(ex As Exception, Method As MethodBase)
            AddAction("Error in " & MethodName(Method) & ": " & ex.Message)
        End Sub

        Private Function MethodName(Method As MethodBase) As String
            ' With no method, the message begins with ": " and no name.
            If Method Is Nothing Then Return ""
            Return Method.DeclaringType.Name & "." & Method.Name
        End Function

        Public Sub WriteActionsToLog()
            SyncLock mvarActions
                ' For example, with 5 entries of which 3 are written, GetRange(3, 2) appends the
                ' last two; with none new, an empty list is appended.
                Dim NewActions As List(Of String) = mvarActions.GetRange(mvarWritten, mvarActions.Count - mvarWritten)
                File.AppendAllLines(mvarLogFilename, NewActions)
                ' If AppendAllLines throws, this line is not reached, so the same entries are
                ' tried again on the next write.
                mvarWritten = mvarActions.Count
            End SyncLock
        End Sub

        Public Function EntireLog(Separator As String) As String
            SyncLock mvarActions
                ' The result includes entries that were already written to the file.
                Return String.Join(Separator, mvarActions)
            End SyncLock
        End Function
    End Class

End Namespace
