Namespace Dns2
    ''' <summary>
    ''' Values match the response code field of a DNS reply header.
    ''' </summary>
    Friend Enum RCODE As Integer
        NO_ERROR = &H0
        FORMAT_ERRROR = &H1
        SERVER_FAILURE = &H2
        NAME_ERROR = &H3
        NOT_IMPLEMENTED = &H4
        REFUSED = &H5
    End Enum

    ''' <summary>
    ''' Values are the DNS record type numbers. UnKnown, 9999, stands outside that list for an
    ''' unrecognised type.
    ''' </summary>
    Friend Enum QTYPE As Integer
        A = &H1 ' 1 - a host address
        NS = &H2 ' 2 - an authoritative name server
        CNAME = &H5 ' 5 - the canonical name for an alias
        SOA = &H6 ' 6 - marks the start of a zone of authority
        WKS = &HB ' 11 - a well known service description
        PTR = &HC ' 12 - a domain name pointer
        HINFO = &HD ' 13 - host information
        MINFO = &HE ' 14 - mailbox or mail list information
        MX = &HF ' 15 - mail exchange
        TXT = &H10 ' 16 - text strings
        UnKnown = &H270F ' 9999 - Unknown QTYPE
    End Enum

    ''' <summary>
    ''' Values match the opcode field of a DNS message header.
    ''' </summary>
    Friend Enum OPCODE As Integer
        QUERY = &H0
        IQUERY = &H1
        STATUS = &H2
    End Enum

    Public Enum DnsReplyCode As Integer
        Ok = &H0
        NoEntries = &H1
        TempError = &H2
    End Enum

    Friend Enum IPVersion As Integer
        IPv4
        IPv6
    End Enum
End Namespace
