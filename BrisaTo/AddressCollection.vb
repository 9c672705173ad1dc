''' <summary>
''' 邮件地址集合
''' </summary>
Public Class AddressCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Wraps the text in a new Address with an empty Name.
    ''' </summary>
    Public Sub Add(ByVal Email As String)
        Dim A As New Address(Email)
        MyBase.Add(A)
    End Sub
    Public Sub Add(ByVal Name As String, ByVal Email As String)
        Dim A As New Address(Name, Email)
        MyBase.Add(A)
    End Sub
    Public Sub Add(ByVal Address As Address)
        MyBase.Add(Address)
    End Sub

    Default Public Property Item( _
        ByVal Index As Integer _
    ) As Address
        Get
            ' Converts the stored object back to Address; Index must lie between 0 and Count-1.
            Return MyBase.Item(Index)
        End Get
        Set(ByVal Value As Address)
            MyBase.Item(Index) = Value
        End Set
    End Property
End Class
