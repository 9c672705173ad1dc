''' <summary>
''' 邮件地址
''' </summary>
Public Class Address
    Private _Name As String
    Private _Email As String
    ''' <summary>
    ''' 名称
    ''' </summary>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    ''' <summary>
    ''' Email地址
    ''' </summary>
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property
    ''' <summary>
    ''' 用户名
    ''' </summary>
    Public ReadOnly Property Username() As String
        Get
            ' Returns an empty string when there is no "@" or when "@" is the first character;
            ' otherwise returns the text before the first "@", so "ab@cd" gives "ab". _Email must
            ' be set first, because the parameterless constructor leaves it Nothing.
            If _Email.IndexOf("@") < 1 Then
                Return ""
            End If

            Return _Email.Substring(0, _Email.IndexOf("@"))
        End Get
    End Property
    ''' <summary>
    ''' 域名
    ''' </summary>
    Public ReadOnly Property Domain() As String
        Get
            ' The result is empty when "@" is missing or is the last character, but a leading "@"
            ' still yields the rest, so "@cd" gives "cd" here while Username gives an empty
            ' string.
            If _Email.IndexOf("@") = -1 Or _Email.IndexOf("@") = _Email.Length - 1 Then
                Return ""
            End If
            Return _Email.Substring(_Email.IndexOf("@") + 1)
        End Get
    End Property
    Sub New()

    End Sub
    Sub New(ByVal Email As String)
        _Name = ""
        _Email = Email
    End Sub
    Sub New(ByVal Name As String, ByVal Email As String)
        _Name = Name
        _Email = Email
    End Sub

    Public Overrides Function ToString() As String
        ' After the single-argument constructor Name is empty, which gives " <ab@cd>" with a
        ' leading space.
        Return _Name & " <" & _Email & ">"
    End Function
End Class
