''' <summary>
''' Keeps an ordered list of objects in a private ArrayList and gives AddressCollection its storage.
''' Add appends to the end, and Remove drops the first item equal to its argument. Item and LastItem
''' read or replace an entry by its position, and Count reports the size.
''' </summary>
Public Class CollectionBase
    Private _Col As New ArrayList
    Public Overridable Sub Add(ByVal Obj As Object)
        _Col.Add(Obj)
    End Sub
    Public Sub Remove(ByVal Obj As Object)
        _Col.Remove(Obj)
    End Sub
    ''' <summary>
    ''' 集合数量
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return _Col.Count
        End Get
    End Property
    ''' <summary>
    ''' 集合项目
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As Object
        Get
            Return _Col(Index)
        End Get
        Set(ByVal Value As Object)
            _Col(Index) = Value
        End Set
    End Property
    Public Property LastItem() As Object
        Get
            ' Both accessors use index Count-1, so on an empty list the index is -1 and ArrayList
            ' throws ArgumentOutOfRangeException.
            Return _Col(_Col.Count - 1)
        End Get
        Set(ByVal Value As Object)
            _Col(_Col.Count - 1) = Value
        End Set
    End Property
    ''' <summary>
    ''' 清空
    ''' </summary>
    Public Sub Clear()
        _Col.Clear()
    End Sub
End Class
