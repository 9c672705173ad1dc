Imports System.Collections.ArrayList
Imports System

Namespace Filter
''' <summary>
''' One filter rule: criteria in RuleInfos, all of which must match, plus the actions Filter applies
''' when they do.
''' </summary>
Public Class Rule
    Public Enum RuleType
        System
        Domain
        User
    End Enum
    Private _CreateDate As Date
    Private _Forward As String
    Private _Name As String
    Private _Reply As String
    Private _ReturnMessage As String
    Private _ID As Long
    Private _SaveToFolder As Long
    Private _OrderNO As Long
    Private _Return As Boolean
    Private _UseNext As Boolean
    Private _Enabled As Boolean
    Private _Refuse As Boolean
    Private _SaveForward As Boolean
    Private _EnableReply As Boolean
    Private _EnableSaveTo As Boolean
    Private _EnableForward As Boolean
    Private _Bounce As Boolean
    Private _Send As Boolean
    Private _RuleInfos As ArrayList
    Public Property [Return] As Boolean
        Get
            Return _Return
        End Get
        Set(value As Boolean)
            _Return = value
        End Set
    End Property
    Public Property ReturnMessage As String
        Get
            Return _ReturnMessage
        End Get
        Set(value As String)
            _ReturnMessage = value
        End Set
    End Property
    Public Property Send As Boolean
        Get
            Return _Send
        End Get
        Set(value As Boolean)
            _Send = value
        End Set
    End Property
    Public Property Bounce As Boolean
        Get
            Return _Bounce
        End Get
        Set(value As Boolean)
            _Bounce = value
        End Set
    End Property
    Public Property EnableForward As Boolean
        Get
            Return _EnableForward
        End Get
        Set(ByVal value As Boolean)
            _EnableForward = value
        End Set
    End Property
    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property
    Public Property EnableSaveTo As Boolean
        Get
            Return _EnableSaveTo
        End Get
        Set(ByVal value As Boolean)
            _EnableSaveTo = value
        End Set
    End Property

    Public Property EnableReply As Boolean
        Get
            Return _EnableReply
        End Get
        Set(ByVal value As Boolean)
            _EnableReply = value
        End Set
    End Property

    Public Property RuleInfos As ArrayList
        Set(ByVal value As ArrayList)
            _RuleInfos = value
        End Set
        Get
            Return _RuleInfos
        End Get
    End Property

    ''' <summary>
    ''' This overload passes no attachments, sender or body, so Sender and BodyText criteria never
    ''' match through it.
    ''' </summary>
    Public Function isMatch(From As Address, Recievers As AddressCollection, Subject As String, Size As Long) As Boolean
        Return Me.isMatch(From, Recievers, Subject, Size, New ArrayList, "", "")
    End Function
    ''' <summary>
    ''' Criteria are combined with AND, and the first failing one stops the loop. A rule with no
    ''' RuleInfos never matches, since result starts False. An unknown field type rejects the whole
    ''' rule.
    ''' </summary>
    Public Function isMatch(ByVal From As Address, Recievers As AddressCollection, Subject As String, Size As Long, AttachNames As ArrayList, Optional ByVal Sender As String = "", Optional ByVal BodyText As String = "") As Boolean

        Dim X, Y As Integer
        Dim RI As RuleInfo
        Dim result As Boolean
        For X = 0 To _RuleInfos.Count - 1
            RI = _RuleInfos(X)
            result = False
            Select Case RI.FieldType
                Case RuleInfo.FieldTypes.From
                    ' Only the email address is compared, never the display name.
                    result = RI.isMatch(From.Email)
                Case RuleInfo.FieldTypes.Reciever
                    ' Any one recipient's email matching satisfies this criterion.
                    For Y = 0 To Recievers.Count - 1

                        result = RI.isMatch(Recievers(Y).Email)
                        If result Then Exit For
                    Next
                Case RuleInfo.FieldTypes.Subject

                    result = RI.isMatch(Subject)
                Case RuleInfo.FieldTypes.Size

                    ' Size is compared as the decimal text of the kilobyte count, so 3 becomes
                    ' "3". How that text is compared is up to RuleInfo.isMatch.
                    result = RI.isMatch(CStr(Size))
                Case RuleInfo.FieldTypes.AttachName
                    ' Any one attachment name matching is enough.
                    For Y = 0 To AttachNames.Count - 1

                        result = RI.isMatch(CStr(AttachNames(Y)))
                        If result Then Exit For
                    Next
                Case RuleInfo.FieldTypes.Sender
                    ' An empty sender or body counts as no match, so these criteria fail for
                    ' messages without them.
                    If Sender <> "" Then
                        result = RI.isMatch(Sender)
                    Else
                        result = False
                    End If
                Case RuleInfo.FieldTypes.BodyText

                    If BodyText <> "" Then
                        result = RI.isMatch(BodyText)
                    Else
                        result = False
                    End If
                Case Else
                    Return False
            End Select
            If Not result Then
                'if not math ,the rule is'not apply through

                Exit For
            End If
        Next
        Return result
    End Function
    Public Property SaveForward As Boolean
        Get
            Return Me._SaveForward
        End Get
        Set(ByVal value As Boolean)
            Me._SaveForward = value
        End Set
    End Property
    Public Property Refuse As Boolean
        Get
            Return Me._Refuse
        End Get
        Set(ByVal value As Boolean)
            Me._Refuse = value
        End Set
    End Property
    Public Property UseNext As Boolean
        Get
            Return Me._UseNext
        End Get
        Set(ByVal value As Boolean)
            Me._UseNext = value
        End Set
    End Property

    Public Property Forward() As String
        Get
            Return Me._Forward
        End Get
        Set(ByVal value As String)
            Me._Forward = value
        End Set
    End Property
    Public Property Name() As String

        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property
    Public Property Reply() As String
        Get
            Return Me._Reply
        End Get
        Set(ByVal value As String)
            Me._Reply = value
        End Set
    End Property
    Public Property ID() As Long
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Long)
            Me._ID = value
        End Set
    End Property
    Public Property SaveToFolder() As Long
        Get
            Return Me._SaveToFolder
        End Get
        Set(ByVal value As Long)
            Me._SaveToFolder = value
        End Set
    End Property
    Public Property OrderNO() As Long
        Get
            Return Me._OrderNO
        End Get
        Set(ByVal value As Long)
            Me._OrderNO = value
        End Set
    End Property
    Public Sub New()
        ' Starts empty so Filter can add criteria. A rule left empty never matches.
        _RuleInfos = New ArrayList
    End Sub
End Class
End Namespace
