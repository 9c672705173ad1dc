' Holds one attachment's file name and raw bytes, loaded from a file path, a stream or a byte
' array, with AttachmentType "file" for paths and "data" otherwise. The UndeliveredMessage flag
' marks the original message attached to a bounce or warning. Attachments is an ArrayList with a
' typed accessor.
Imports System.IO
Namespace Mime
    Public Class Attachment
#Region "Members"

#Region "Properites"
        Private mUndeliveredMessage As Boolean = False
        Private mFilename As String
        Private mFileData As Byte()
        Private mFileType As String
        ReadOnly Property UndeliveredMessage() As Boolean
            Get
                Return mUndeliveredMessage
            End Get
        End Property
        ReadOnly Property FileName() As String
            Get
                Return mFilename
            End Get
        End Property
        ReadOnly Property FileData() As Byte()
            Get
                Return mFileData
            End Get
        End Property
        ReadOnly Property AttachmentType() As String
            Get
                Return mFileType
            End Get
        End Property
#End Region

#End Region

#Region "Constructors"

        Public Sub New(ByVal Filename As String)
            NewFileName(Filename)
        End Sub
        Private Sub NewFileName(ByVal FileName As String)
            mFileType = "file"
            ' FileShare.ReadWrite lets the file be read while another process still has it open
            ' for writing. A zero-length file yields an empty array, and only the file name
            ' without its directory is kept.
            Dim fs As FileStream = IO.File.Open(FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            ReDim mFileData(CInt(fs.Length - 1))
            fs.Read(mFileData, 0, fs.Length)
            fs.Close()
            mFilename = IO.Path.GetFileName(FileName)
        End Sub
        Public Sub New(ByVal Filename As String, ByVal UndeliveredMessage As Boolean)
            mUndeliveredMessage = UndeliveredMessage
            NewFileName(Filename)
        End Sub

        Public Sub New(ByVal FileName As String, ByVal Strm As Stream)
            mFilename = FileName
            mFileType = "data"
            ' Reads from the stream's current position to its end, then restores the position;
            ' length 100 at position 20 gives 80 bytes.
            Dim Offset As Integer = Strm.Position
            ReDim mFileData(CInt(Strm.Length - Offset) - 1)
            Strm.Read(mFileData, 0, Strm.Length - Offset)
            Strm.Position = Offset
        End Sub

        Public Sub New(ByVal FileName As String, ByVal Data As Byte())
            mFilename = FileName
            mFileType = "data"
            ' Keeps the caller's array itself, so later changes to it show up here.
            mFileData = Data
        End Sub
#End Region

    End Class

    Public Class Attachments
        Inherits ArrayList
        Public Overrides Function Add(ByVal Attachment As Object) As Integer
            MyBase.Add(Attachment)
        End Function

        ''' <summary>
        ''' Throws InvalidCastException if the stored item is not an Attachment.
        ''' </summary>
        Public Function Items(ByVal Index As Integer) As Attachment
            Return CType(MyBase.Item(Index), Attachment)
        End Function
    End Class
End Namespace
