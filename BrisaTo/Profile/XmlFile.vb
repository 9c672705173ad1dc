' Wraps an XmlDocument for reading values laid out as root, then section elements, then key
' elements. It can also write the document back to the path it was loaded from.
Imports System.Xml

Namespace Profile
    Public Class XmlFile
        Private mFileName As String = ""
        Private mDoc As XmlDocument = Nothing

        Public Sub New()
            mDoc = New XmlDocument
            ' With no resolver, external references such as DTDs are not fetched while loading.
            mDoc.XmlResolver = Nothing
        End Sub

        Public Sub New(ByVal FileName As String)
            mDoc = New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(FileName)
            ' The path is kept only after Load succeeds, so Save writes back to the same file.
            mFileName = FileName
        End Sub

        ' Returns the value of the node Key below the node Section, or
        ' DefaultValue if either is not found.  Case insensitive.
        Public Function ReadNote(ByVal Section As String, ByVal Key As String, Optional ByVal DefaultValue As String = "") As String
            Dim Root As XmlElement = mDoc.DocumentElement

            ' Only two levels are searched, and names are compared lower-cased. The first matching
            ' key's InnerText wins.
            For Each SectionNode As XmlNode In Root.ChildNodes
                If SectionNode.Name.ToLower = Section.ToLower Then
                    For Each KeyNode As XmlNode In SectionNode.ChildNodes
                        If KeyNode.Name.ToLower = Key.ToLower Then
                            Return KeyNode.InnerText
                        End If
                    Next
                End If
            Next

            Return DefaultValue
        End Function

        Public Sub Save()
            mDoc.Save(mFileName)
        End Sub
    End Class
End Namespace
