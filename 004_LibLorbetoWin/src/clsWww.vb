Imports LibLorbetoWin.Globals

''' <summary>
''' Addresses on the maker's site. The site is the setting UpdateSite, by default the maker's own.
''' </summary>
Public Class clsWww

    Public Const DefaultSite As String = "http://www.lorbeto.example/"

    Public Function Site() As String
        Dim Address As String = cSettings.sGet("UpdateSite", DefaultSite)
        If Not Address.EndsWith("/") Then Address &= "/"
        Return Address
    End Function

    ''' <summary>
    ''' The file holding the newest version number, such as yGridVersion.txt or
    ''' yGridBetaVersion.txt.
    ''' </summary>
    Public Function GenVersionLink(Program As String, Beta As Boolean) As String
        Return Site() & Program & If(Beta, "Beta", "") & "Version.txt"
    End Function

    ''' <summary>
    ''' The text describing that version, such as yGridDetails.txt.
    ''' </summary>
    Public Function GenDetailsLink(Program As String, Beta As Boolean) As String
        Return Site() & Program & If(Beta, "Beta", "") & "Details.txt"
    End Function

End Class
