''' <summary>
''' Carries the RestorableItem that an undo or redo step applies. It is set once by the constructor
''' and can only be read after that.
''' </summary>
Public Class UndoRedoEventArgs
    Inherits EventArgs
#Region "Properties"
    Private _CurrentItem As RestorableItem
    Public ReadOnly Property CurrentItem() As RestorableItem
        Get
            Return _CurrentItem
        End Get
    End Property
#End Region

    Public Sub New(ByVal currentItem As RestorableItem)
        _CurrentItem = currentItem
    End Sub
End Class
