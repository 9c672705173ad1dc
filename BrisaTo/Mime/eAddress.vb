' Splits one address string into a display name and an email address. Parse splits at the last
' space, else at the last '<', else tests whether the whole string is an email. ParseName then
' strips the surrounding double quotes from the name. Mailbox and Domain derive the parts of the
' email, and eAddressCollection parses plain strings on Add.
Imports BrisaTo.Fun.[Global]
Namespace Mime
    Public Class eAddress
        Dim m_eAddress As String = ""
        Dim m_Name As String = ""
        Dim m_Email As String = ""

        ''' <summary>
        ''' The input is trimmed before parsing; the Debug output appears only in builds with DEBUG
        ''' defined.
        ''' </summary>
        Sub New(ByVal address As String)
            Debug.Print(address)
            m_eAddress = address.Trim()
            Parse()
            ParseName()
        End Sub
        ReadOnly Property Email() As String
            Get
                Return m_Email
            End Get
        End Property
        ''' <summary>
        ''' Keeps the text between the first and last double quote, dropping anything outside them;
        ''' with fewer than two quotes the name is unchanged.
        ''' </summary>
        Private Sub ParseName()
            Dim TempInt As Integer
            Debug.WriteLine(m_Name)
            TempInt = m_Name.IndexOf("""")
            If TempInt > -1 And m_Name.LastIndexOf("""") > TempInt Then
                m_Name = m_Name.Substring(TempInt + 1, m_Name.LastIndexOf("""") - TempInt - 1)
                Debug.WriteLine(m_Name)
            Else
            End If

        End Sub
        Private Sub Parse()
            Dim TempInt As Integer
            TempInt = m_eAddress.LastIndexOf(" ")
            Dim Found As Boolean
            If TempInt > -1 Then
                Found = TempInt < m_eAddress.Length - 1
                If Found Then
                    m_Email = m_eAddress.Substring(TempInt + 1).Replace("<", "").Replace(">", "").Trim
                Else
                    m_Email = ""
                End If
                Found = TempInt > 0
                If Found Then
                    m_Name = m_eAddress.Substring(0, TempInt)
                Else
                    m_Name = ""
                End If
            Else
                TempInt = m_eAddress.LastIndexOf("<")
                Found = TempInt > -1
                If Found Then
                    Dim ff As Boolean
                    ff = TempInt < m_eAddress.Length - 1
                    If ff Then
                        m_Email = m_eAddress.Substring(TempInt + 1).Replace(">", "").Trim
                    Else
                        m_Email = ""
                    End If
                    Found = TempInt > 0
                    If Found Then
                        m_Name = m_eAddress.Substring(0, TempInt)
                    Else
                        m_Name = ""
                    End If
                Else
                    Found = IsEmail(m_eAddress.Trim)
                    If Found Then
                        m_Email = m_eAddress.Trim
                    Else
                        m_Name = m_eAddress
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Text before the first @; the whole email when @ is missing or first.
        ''' </summary>
        Public ReadOnly Property Mailbox() As String
            Get
                If Email.IndexOf("@") > 0 Then
                    Return Email.Substring(0, Email.IndexOf("@"))
                Else
                    Return Email
                End If
            End Get
        End Property

        ''' <summary>
        ''' Text after the first @, or empty when there is no @ or it is the last character.
        ''' </summary>
        Public ReadOnly Property Domain() As String
            Get
                Dim intTemp As Integer = Email.IndexOf("@")
                Dim Found As Boolean
                Found = intTemp > -1 And intTemp < Email.Length - 1
                If Found Then
                    Return Email.Substring(intTemp + 1)
                Else
                    Return ""
                End If
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property
    End Class

    Public Class eAddressCollection
        Inherits CollectionBase
        ''' <summary>
        ''' The string goes through eAddress parsing, so "Name &lt;addr&gt;" forms are accepted.
        ''' </summary>
        Public Overloads Sub Add(ByVal [Email] As String)
            Dim n As New eAddress([Email])
            MyBase.Add(n)
        End Sub
        Public Overloads Sub Add(ByVal Address As eAddress)
            MyBase.Add(Address)
        End Sub

        Default Public Property Item(ByVal Index As Integer) As eAddress
            Get
                Return CType(MyBase.Item(Index), eAddress)
            End Get
            Set(ByVal Value As eAddress)
                MyBase.Item(Index) = Value
            End Set
        End Property
    End Class
End Namespace
