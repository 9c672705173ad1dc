''' <summary>BrisaTo.DES, which keeps the passwords.</summary>
Public Class DesTests
    <Fact>
    Public Sub EncryptIsHexDeterministicAndDecryptReverses()
        ' Same text and key give the same uppercase hex, another key changes it, and Decrypt
        ' restores the text with its non-ASCII letter intact.
        Dim e As String = BrisaTo.DES.Encrypt("pässword 1", "CHANGEME", "")
        Assert.Matches("^[0-9A-F]+$", e)
        Assert.Equal(e, BrisaTo.DES.Encrypt("pässword 1", "CHANGEME", ""))
        Assert.NotEqual(e, BrisaTo.DES.Encrypt("pässword 1", "OTHERKEY", ""))
        Assert.Equal("pässword 1", BrisaTo.DES.Decrypt(e, "CHANGEME", ""))
    End Sub

    <Theory>
    <InlineData("not hex at all!!")>
    <InlineData("ABC")>
    <InlineData("00112233445566778899AABBCCDDEEFF")>
    Public Sub DecryptRefusesWhatEncryptDidNotMake(ByVal Text As String)
        ' Non-hex text, odd-length hex and well-formed hex from no Encrypt call must each throw;
        ' any exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() BrisaTo.DES.Decrypt(Text, "CHANGEME", ""))
    End Sub
End Class
