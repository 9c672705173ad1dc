Imports System
Imports System.Collections
Imports System.IO
Namespace MailStore
    ''' <summary>
    ''' Queues one outgoing message: it copies the message file into the queue folder under a new
    ''' database id, then records the recipients.
    ''' </summary>
    Public Class ExMail
        Dim mFrom As BrisatoUser
        Dim mMessageFile As String
        Dim mRcpts As ArrayList

        Dim mAfterDelete As Boolean

        ''' <summary>
        ''' mRcpts is the very list passed to the constructor, so added recipients also appear in
        ''' the caller's list.
        ''' </summary>
        Public Sub AddRcpt(ByVal Address As String)
            mRcpts.Add(Address)
        End Sub
        Public Sub New(ByVal From As BrisatoUser, ByVal MessageFile As String, ByVal AfterDelete As Boolean, ByVal Rcpts As ArrayList)
            mRcpts = Rcpts
            mFrom = From
            mMessageFile = MessageFile
            mAfterDelete = AfterDelete
        End Sub
        ''' <summary>
        ''' The queue entry and file copy come first. The source file is deleted only after a
        ''' successful copy, and NewExMailOK is called only after every recipient row is written. A
        ''' failed copy (ExID 0) adds no recipients and keeps the source file.
        ''' </summary>
        Public Sub Save()
            ' Falls back to the stored address when no sending address was set.
            If mFrom.UseAddress = "" Then mFrom.UseAddress = mFrom.Addr
            Dim ExID As Long = CreateExchangeMail(mFrom.Id, mFrom.UseAddress, mMessageFile)
            If mAfterDelete And ExID > 0 Then System.IO.File.Delete(mMessageFile)

            If ExID > 0 Then
                For I As Integer = 0 To mRcpts.Count - 1
                    DB.BrisatoMail.NewExMailRcpt(ExID, mRcpts(I))
                Next
                DB.BrisatoMail.NewExMailOK(ExID)
            End If

        End Sub
        ''' <summary>
        ''' Creates the database record first to get the id that names the queued file; for example,
        ''' id 42 gives BinPath\queue\42.eml. If saving fails, the record is removed through
        ''' DeleteExMail and 0 is returned.
        ''' </summary>
        Private Function CreateExchangeMail(ByVal From As Long, ByVal FromAddress As String, ByVal File As String) As Long
            Dim Ex As Long = DB.BrisatoMail.NewExMail(From, FromAddress)
            If Not Directory.Exists(BinPath & "\queue") Then Directory.CreateDirectory(BinPath & "\queue")

            If Not Mailbox.SaveMailToFile(File, BinPath & "\queue\" & Ex.ToString() & ".eml", "") Then
                DB.BrisatoMail.DeleteExMail(Ex, True)
                Ex = 0
            End If
            Return Ex
        End Function
    End Class

End Namespace
