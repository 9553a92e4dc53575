Imports LibLorbetoWin.Globals

''' <summary>
''' Finds the program's data folder, where its ini and Log.txt are kept.
''' </summary>
Public Class clsFindSettingsFolder

    ''' <summary>
    ''' The exe's folder where the ini already stands there (unless AlwaysUseAppData), else a folder
    ''' of the program's name in the user's application data, made when missing.
    ''' </summary>
    Public Function FindSettingsFolder(IniName As String, AlwaysUseAppData As Boolean) As String
        Dim ExeFolder As String = AppDomain.CurrentDomain.BaseDirectory
        If Not AlwaysUseAppData AndAlso IO.File.Exists(IO.Path.Combine(ExeFolder, IniName)) Then Return ExeFolder

        Dim DataFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ExeRoot)
        IO.Directory.CreateDirectory(DataFolder)
        Return DataFolder
    End Function

End Class
