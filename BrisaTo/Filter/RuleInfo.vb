Namespace Filter
    ''' <summary>
    ''' One filter condition: a message field, a relation and a comparison value, which isMatch
    ''' tests against that field's text.
    ''' </summary>
    Public Class RuleInfo
        Enum FieldTypes
            From = 0
            Reciever = 1
            Subject = 2
            Size = 3
            AttachName = 4
            Sender = 5
            BodyText = 6
        End Enum
        Enum RelationType
            Include = 0
            UnInclude = 1
            Equal = 2
            UnEqual = 3
            BeginAs = 4
            EndAs = 5
            LessThan = 6
            NotLessThan = 7
            IsRegex = 8
            IsNotRegex = 9
        End Enum

        Private _FieldType As FieldTypes
        Private _Relation As RelationType
        Private _Value As Object
        Private _Ignore As Boolean = False
        Private _Enabled As Boolean = True
        Public Property Enabled() As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal Value As Boolean)
                _Enabled = Value
            End Set
        End Property
        Public Property FieldType() As FieldTypes
            Get
                Return _FieldType
            End Get
            Set(ByVal Value As FieldTypes)
                _FieldType = Value
            End Set
        End Property
        ''' <summary>
        ''' The getter converts the stored value by field type: Long for Size and String for every
        ''' other field. The setter stores the value unconverted, so a non-numeric Size value only
        ''' fails, with InvalidCastException, when it is read.
        ''' </summary>
        Public Property Value() As Object
            Get
                If _FieldType = FieldTypes.Size Then
                    Return CLng(_Value)
                Else
                    Return CStr(_Value)
                End If
            End Get
            Set(ByVal value As Object)
                _Value = value
            End Set
        End Property
        Public ReadOnly Property StringValue() As String
            Get
                Return CStr(_Value)
            End Get
        End Property
        Public ReadOnly Property LongValue() As Long
            Get
                Return CLng(_Value)
            End Get
        End Property
        Public Property Ignore() As Boolean
            Get
                Return _Ignore
            End Get
            Set(ByVal Value As Boolean)
                _Ignore = Value
            End Set
        End Property
        Public Property Relation() As RelationType
            Get
                Return _Relation
            End Get
            Set(ByVal Value As RelationType)
                _Relation = Value
            End Set
        End Property
        Public Sub New(ByVal F As FieldTypes, ByVal R As RelationType, ByVal V As Object, Optional ByVal I As Boolean = True)
            _FieldType = F
            _Relation = R
            _Value = V
            _Ignore = I
        End Sub
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Des is the field's text, or the size written as digits for Size. Text relations are
        ''' decided from the first position of the value. For example, value "ab" in "xaby" gives
        ''' Pos 1, so Include is true while BeginAs and Equal are false.
        ''' </summary>
        Public Function isMatch(ByVal Des As String) As Boolean
            Select Case _FieldType
                Case FieldTypes.AttachName, FieldTypes.BodyText, FieldTypes.From, FieldTypes.Reciever, FieldTypes.Sender, FieldTypes.Subject
                    Dim Pos As Integer
                    If _Ignore Then
                        ' Both sides are lowered only for this search and for EndAs; the regex
                        ' cases use the pattern as given, whatever Ignore says.
                        Pos = Des.ToLower.IndexOf(StringValue.ToLower)
                    Else
                        Pos = Des.IndexOf(StringValue)
                    End If
                    Select Case _Relation
                        Case RelationType.BeginAs
                            Return (Pos = 0)
                        Case RelationType.EndAs
                            Return If(_Ignore, Des.ToLower, Des).EndsWith(If(_Ignore, StringValue.ToLower, StringValue))
                        Case RelationType.Include
                            Return Not (Pos = -1)
                        Case RelationType.UnInclude
                            Return (Pos = -1)
                        Case RelationType.Equal
                            ' Found at position 0 with equal length means the whole string
                            ' matches; UnEqual is the negation of that test written out.
                            Return (Pos = 0) And (StringValue.Length = Des.Length)
                        Case RelationType.UnEqual
                            Return (Pos = -1) Or ((Pos >= 0) And Not (StringValue.Length = Des.Length))
                        Case RelationType.IsRegex, RelationType.IsNotRegex
                            ' The pattern is compiled on every call, and an invalid pattern throws
                            ' ArgumentException out of isMatch.
                            Dim R As New Text.RegularExpressions.Regex(StringValue)
                            If R.IsMatch(Des) Then
                                Return _Relation = RelationType.IsRegex
                            Else
                                Return _Relation = RelationType.IsNotRegex
                            End If
                        ' LessThan and NotLessThan have no meaning for text fields and give False.
                        Case Else
                            Return False
                    End Select
                Case FieldTypes.Size
                    ' Non-numeric text never matches. For example, value 1000 with LessThan
                    ' matches "999" but not "1000", which NotLessThan matches.
                    If Not IsNumeric(Des) Then Return False
                    Dim Size As Long = CLng(Des)
                    Select Case _Relation
                        Case RelationType.LessThan
                            Return (Size < LongValue)
                        Case RelationType.NotLessThan
                            Return (Size >= LongValue)
                        ' Text relations give False for a Size rule.
                        Case Else
                            Return False
                    End Select
                Case Else
                    Return False
            End Select

        End Function

    End Class

End Namespace
