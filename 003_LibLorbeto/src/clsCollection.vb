''' <summary>
''' A keyed collection whose positions count from 1, in the order the items were added (or placed
''' with Before/After). Keys are optional; a missing key or position throws, as VB's Collection does.
''' </summary>
Public Class clsCollection(Of T)
    Implements IEnumerable(Of T)

    Private mvarItems As New List(Of T)
    Private mvarKeys As New List(Of String)
    Private mvarByKey As New Dictionary(Of String, T)
    ''' <summary>
    ''' The position of the first item: 1 here, 0 in clsCollectionZB.
    ''' </summary>
    Protected mvarBase As Integer = 1

    ''' <summary>
    ''' Before and After are items already held; the new item goes just in front of or just behind
    ''' that item. A key that is already held throws ArgumentException.
    ''' </summary>
    Public Sub Add(Item As T, Optional Key As String = "", Optional Before As Object = Nothing, Optional After As Object = Nothing)
        Dim Position As Integer = mvarItems.Count
        If Before IsNot Nothing Then Position = mvarItems.IndexOf(Before)
        If After IsNot Nothing Then Position = mvarItems.IndexOf(After) + 1
        If Position < 0 Then Throw New ArgumentException("The item to place the new one beside is not held.")

        If Not String.IsNullOrEmpty(Key) Then mvarByKey.Add(Key, Item)
        mvarItems.Insert(Position, Item)
        mvarKeys.Insert(Position, Key)
    End Sub

    Public Sub Remove(Index As Integer)
        Dim Key As String = mvarKeys(Index - mvarBase)
        If Not String.IsNullOrEmpty(Key) Then mvarByKey.Remove(Key)
        mvarItems.RemoveAt(Index - mvarBase)
        mvarKeys.RemoveAt(Index - mvarBase)
    End Sub

    Public Sub Remove(Key As String)
        Remove(mvarKeys.IndexOf(Key) + mvarBase)
    End Sub

    Public Function ByKey(Key As String) As T
        Return mvarByKey(Key)
    End Function

    Public Function ByID(ID As Integer) As T
        Return ByKey(ID.ToString)
    End Function

    Public Function ByIndex(Index As Integer) As T
        Return mvarItems(Index - mvarBase)
    End Function

    Default Public ReadOnly Property Item(Key As String) As T
        Get
            Return ByKey(Key)
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As T
        Get
            Return ByIndex(Index)
        End Get
    End Property

    Public Function Contains(Key As String) As Boolean
        Return Key IsNot Nothing AndAlso mvarByKey.ContainsKey(Key)
    End Function

    Public Sub Clear()
        mvarItems.Clear()
        mvarKeys.Clear()
        mvarByKey.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mvarItems.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return mvarItems.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
