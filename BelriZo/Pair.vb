''' <summary>
''' Holds two untyped values that the constructor sets together, each readable or replaceable
''' through its own property; the getters return by assigning to the property name.
''' </summary>
Public Class Pair
    Private mFirst, mSecond As Object
    Sub New(ByVal First As Object, ByVal Second As Object)
        mFirst = First
        mSecond = Second
    End Sub
    Public Property First() As Object
        Get
            First = mFirst
        End Get
        Set(ByVal Value As Object)
            mFirst = Value
        End Set
    End Property
    Public Property Second() As Object
        Get
            Second = mSecond
        End Get
        Set(ByVal Value As Object)
            mSecond = Value
        End Set
    End Property
End Class
