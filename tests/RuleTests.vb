''' <summary>Filter rules matched against one message: each field type and relation, with and without case.</summary>
Public Class RuleTests
    <Theory>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.From, BrisaTo.Filter.RuleInfo.RelationType.Include, "ann@example", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.From, BrisaTo.Filter.RuleInfo.RelationType.Include, "ann@example", False, False)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Reciever, BrisaTo.Filter.RuleInfo.RelationType.Equal, "BOB@test.org", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Reciever, BrisaTo.Filter.RuleInfo.RelationType.UnEqual, "bob@test.org", True, False)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Subject, BrisaTo.Filter.RuleInfo.RelationType.BeginAs, "report", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Subject, BrisaTo.Filter.RuleInfo.RelationType.EndAs, "report", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Subject, BrisaTo.Filter.RuleInfo.RelationType.EndAs, "report", False, False)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Subject, BrisaTo.Filter.RuleInfo.RelationType.UnInclude, "invoice", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Size, BrisaTo.Filter.RuleInfo.RelationType.LessThan, "20", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Size, BrisaTo.Filter.RuleInfo.RelationType.NotLessThan, "20", True, False)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.AttachName, BrisaTo.Filter.RuleInfo.RelationType.EndAs, ".pdf", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Sender, BrisaTo.Filter.RuleInfo.RelationType.Include, "list@", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.BodyText, BrisaTo.Filter.RuleInfo.RelationType.IsRegex, "see .* soon", True, True)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.BodyText, BrisaTo.Filter.RuleInfo.RelationType.IsNotRegex, "see .* soon", True, False)>
    Public Sub RuleMatchesTheMessage(ByVal Field As BrisaTo.Filter.RuleInfo.FieldTypes, ByVal Relation As BrisaTo.Filter.RuleInfo.RelationType, ByVal Value As String, ByVal IgnoreCase As Boolean, ByVal Expected As Boolean)
        Dim rule As New BrisaTo.Filter.Rule
        rule.RuleInfos.Add(New BrisaTo.Filter.RuleInfo(Field, Relation, Value, IgnoreCase))
        Dim receivers As New BrisaTo.AddressCollection
        receivers.Add("Bob", "bob@test.org")
        Dim attachments As New ArrayList From {"plan.PDF"}
        Assert.Equal(Expected, rule.isMatch(New BrisaTo.Address("Ann", "Ann@Example.org"), receivers, "Report of the monthly Report", 12, attachments, "list@example.org", "see you soon"))
    End Sub

    <Theory>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.AttachName)>
    <InlineData(BrisaTo.Filter.RuleInfo.FieldTypes.Reciever)>
    Public Sub ConditionOnAListFailsWhenTheMessageHasNone(ByVal Field As BrisaTo.Filter.RuleInfo.FieldTypes)
        ' The subject condition alone would match "report". The false result therefore comes from
        ' the attachment or receiver condition, whose list is empty.
        Dim rule As New BrisaTo.Filter.Rule
        rule.RuleInfos.Add(New BrisaTo.Filter.RuleInfo(BrisaTo.Filter.RuleInfo.FieldTypes.Subject, BrisaTo.Filter.RuleInfo.RelationType.Include, "report"))
        rule.RuleInfos.Add(New BrisaTo.Filter.RuleInfo(Field, BrisaTo.Filter.RuleInfo.RelationType.Include, "a"))
        Assert.False(rule.isMatch(New BrisaTo.Address("Ann", "ann@example.org"), New BrisaTo.AddressCollection, "report", 12, New ArrayList))
    End Sub
End Class
