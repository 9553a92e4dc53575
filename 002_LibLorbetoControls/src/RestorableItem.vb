''' <summary>
''' A value type for one recorded edit: the kind of edit, the character index where it applies, and
''' the text involved. Because it is a structure, assigning it copies all three values. ToString
''' shows all three, with the text in brackets so that empty or whitespace text stays visible.
''' </summary>
Public Structure RestorableItem
#Region "Properties"
    Private _EditType As EditType
    Property EditType() As EditType
        Get
            Return _EditType
        End Get
        Set(ByVal value As EditType)
            _EditType = value
        End Set
    End Property

    Private _Position As Integer
    Property Position() As Integer
        Get
            Return _Position
        End Get
        Set(ByVal Value As Integer)
            _Position = Value
        End Set
    End Property

    Private _Text As String
    Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property
#End Region ' Properties

    Public Overrides Function ToString() As String
        Return "Position: " & Position & " Action: " & EditType.ToString & " Text: [" & Text & "]"
    End Function
End Structure
