Namespace SMTP

Public Class SMTPRcptCollection
    Inherits CollectionBase

    Public Overloads Sub Add(ByVal [Email] As String)
        Dim Item As New SMTPRcpt([Email])
        MyBase.List.Add(Item)
    End Sub

    Default Public Property Item(ByVal Index As Integer) As SMTPRcpt
        Get
            ' CType throws InvalidCastException for an item that is not an SMTPRcpt; index errors
            ' come from CollectionBase.
            Return CType(MyBase.List(Index), SMTPRcpt)
        End Get
        Set(ByVal value As SMTPRcpt)
            MyBase.List(Index) = value
        End Set
    End Property

End Class

Public Class SMTPRcpt
    Public Address As String
    ''' <summary>
    ''' Success and FatalError start False, so a recipient counts as undelivered until they are set.
    ''' </summary>
    Public Success As Boolean = False
    Public Message As String
    Public FatalError As Boolean = False

    Public Sub New()

    End Sub

    Public Sub New(ByVal [Email] As String)
        Me.Address = [Email]
    End Sub
End Class

End Namespace
