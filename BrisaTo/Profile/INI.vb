Imports System.IO
Imports System.Text


Namespace Profile
    ' This class defines an INI file.  An INI file is a special type of 
    ' structured text file that is separated into sections (Section objects).
    ' The sections are then broken down into keys (Key objects).

    ' A program can switch between different INI files by populating this
    ' structure with a different file and calling LoadFile().
    Public Class INIFile
        ' Constructors -------------------------------------------------------------

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The file is loaded right away; see LoadFile for what an empty, missing or unreadable path
        ''' leaves behind.
        ''' </summary>
        Public Sub New(ByVal FileName As String)
            LoadFile(FileName)
        End Sub

        ' Properties ---------------------------------------------------------------

        ' Character that precedes comments.
        Public CommentChar As Char = ";"c

        ''' <summary>
        ''' These delimiters are read on every parse and every write, so changing them between
        ''' LoadFile and SaveFile writes the file with the new characters.
        ''' </summary>
        Public SectionOpenChar As Char = "["c
        Public SectionCloseChar As Char = "]"c

        ' Character that separates names and values.
        Public NameValueDelimChar As Char = "="c

        ' The path that the INI file is saved  as.
        Private mFileName As String

        Public Property FileName() As String
            Get
                Return mFileName
            End Get

            Set(ByVal Value As String)
                mFileName = Value
            End Set
        End Property


        ' List of Section objects associated with the INIFile.
        Public Sections As New List(Of Section)

        '  ''' <summary>Loads the specified file and populates this structure.</summary>
        '  ''' <param name="FileName">The path to load.</param>
        Public Sub LoadFile(ByVal FileName As String)
            ' The path is stored before the empty check so that a later SaveFile() writes back to
            ' it.
            Me.mFileName = FileName

            ' An empty path returns here without clearing Sections, so any earlier contents stay.
            If String.IsNullOrEmpty(Me.mFileName) Then Return

            Dim Text As String = ""

            ' A missing file is not an error: Text stays empty, so the Contents assignment below
            ' clears all sections. A file that exists but cannot be read throws, so a later save
            ' cannot overwrite it with an empty structure.
            Try
                ' SaveFile writes with the same Encoding.Default, so characters round-trip. A byte
                ' order mark in the file still overrides this encoding when reading.
                Using Reader As New StreamReader(Me.mFileName, Encoding.Default)
                    Text = Reader.ReadToEnd
                    Reader.Close()
                End Using
            Catch ex As Exception When Not File.Exists(Me.mFileName)

            End Try

            ' Assigning Contents parses the text and replaces every section.
            Me.Contents = Text
        End Sub

        '  ''' <summary>Saves the file <i>FileName</i> with the contents of this
        '  ''' structure.</summary>
        '  ''' <exception cref="FileNotSpecifiedException">If no file was specifed
        '  ''' for either the FileName parameter or the File property.</exception>
        Public Sub SaveFile()
            Me.SaveFile(Me.FileName)
        End Sub

        Public Sub SaveFile(ByVal FileName As String)

            ' If no parameters were specified, such as not specifying a FileName for
            ' Save, try to use the File property.  If the filename is still nothing
            ' after that, raise an exception.
            If String.IsNullOrEmpty(FileName) Then
                FileName = Me.FileName
            End If

            If String.IsNullOrEmpty(FileName) Then
                Throw New FileNotSpecifiedException
            End If


            ' FileMode.Create truncates an existing file, so the whole file is rewritten from
            ' Contents.
            Using file As New FileStream(FileName, FileMode.Create)

                ' has to be byted together for some reason.
                Dim Output() As Byte = Encoding.Default.GetBytes(Me.Contents)
                ' GetBytes adds no byte order mark and uses the same encoding that LoadFile reads
                ' with.
                file.Write(Output, 0, Output.Length)

                file.Close()
            End Using

        End Sub

        '  ''' <summary>Finds the section <i>SectionName</i> and returns the
        '  ''' Section object.</summary>
        '  ''' <param name="SectionName">The section name to search for.</param>
        '  ''' <returns>Null if no section by that name exists.</returns>
        '  ''' <remarks>Case insensitive.</remarks>
        Public Function FindSection(ByVal SectionName As String) As Section

            ' Names are compared after ToLower, so "Mail" matches "MAIL", and with duplicate names
            ' the first in list order wins. The unnamed section has Name Nothing and matches only
            ' a Nothing SectionName.
            For Each Section As Section In Me.Sections
                If Section.Name Is Nothing Then
                    If SectionName Is Nothing Then Return Section
                ElseIf SectionName IsNot Nothing AndAlso Section.Name.ToLower = SectionName.ToLower Then
                    Return Section
                End If

            Next
            Return Nothing
        End Function

        '  ''' <summary>Finds the key <i>KeyName</i> in section <i>SectionName</i>.</summary>
        '  ''' <param name="SectionName">The section to search.</param>
        '  ''' <param name="KeyName">The key to look for.</param>
        '  ''' <returns>Null if either the section or key was not found.</returns>
        Public Function FindKey(ByVal SectionName As String, ByVal KeyName As String) As Key
            Dim Section As Section = Me.FindSection(SectionName)
            If Section IsNot Nothing Then Return Section.FindKey(KeyName)

            Return Nothing
        End Function

        '  ''' <summary>Gets the value of key <i>KeyName</i> in section
        '  ''' <i>SectionName</i>.</summary>
        '  ''' <param name="SectionName">The section to search.</param>
        '  ''' <param name="KeyName">The key to look for.</param>
        '  ''' <returns>Null if either the section or key could not be found.</returns>
        Public Function GetValue(ByVal SectionName As String, ByVal KeyName As String) As String
            Dim Key As Key = Me.FindKey(SectionName, KeyName)
            ' A key written without a delimiter has Value Nothing, so a Nothing result can also
            ' mean the key exists.
            If Key IsNot Nothing Then Return Key.Value

            Return Nothing
        End Function

        '  ''' <summary>
        '  ''' Like the other GetValue method, except returns the specificed
        '  ''' default value if a section or key is not returned.
        '  ''' </summary>
        Public Function GetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal Def As String) As String
            Dim Key As Key = Me.FindKey(SectionName, KeyName)
            ' Only a missing section or key gives Def; an existing key with Value Nothing returns
            ' Nothing, not Def.
            If Key IsNot Nothing Then
                Return Key.Value
            Else
                Return Def
            End If
        End Function

        '  ''' <summary>
        '  ''' Loads the INI file <i>FileName</i> and returns the value of the key
        '  ''' <i>KeyName</i> in section <i>SectionName</i>.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to search.</param>
        '  ''' <param name="KeyName">The key to look for.</param>
        '  ''' <param name="DefaultValue">The value to return if either the section
        '  ''' or key was not found.</param>
        '  ''' <param name="FileName">The file to load.</param>
        Public Shared Function GetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String, ByVal FileName As String) As String
            ' Each call reads the file anew, and nothing is cached between calls.
            Dim Temp As New INIFile(FileName)
            Return Temp.GetValue(SectionName, KeyName, DefaultValue)
        End Function

        '  ''' <summary>
        '  ''' Sets the value of key <i>KeyName</i> to <i>Value</i>, adding the key
        '  ''' and/or section if either of them do not exist.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section of the key.</param>
        '  ''' <param name="KeyName">The name of the key.</param>
        '  ''' <param name="Value">The value to set.</param>
        '  ''' <exception cref="KeyNotFoundException">If the KeyName parameter is not specified.</exception>
        Public Sub SetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal Value As String)

            ' This is the Friend KeyNotFoundException from this file, so callers outside the
            ' assembly can catch it only as Exception.
            If String.IsNullOrEmpty(KeyName) Then
                Throw New KeyNotFoundException(Nothing)
            End If


            ' Get the section
            Dim Section As Section = Me.FindSection(SectionName)

            ' If the section doesn't exist, create it.
            If Section Is Nothing Then
                ' New sections go at the end of the list, so they are written after the existing
                ' ones.
                Section = New Section(SectionName)
                Me.Sections.Add(Section)
            End If

            ' Get the key.
            Dim Key As Key = Section.FindKey(KeyName)

            ' If the key doesn't exist, add it.
            If Key Is Nothing Then
                ' This runs only when no key matches case-insensitively, so setting "port" reuses
                ' an existing "Port" and keeps its spelling.
                Key = New Key
                Key.Name = KeyName
                Section.Keys.Add(Key)
            End If

            ' set the value.
            Key.Value = Value
        End Sub

        '  ''' <summary>
        '  ''' Loads the INI file <i>FileName</i>, sets the value <i>Value</i> for
        '  ''' the key <i>KeyName</i> in section <i>SectionName</i>, then saves the
        '  ''' INI file.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section of the key.</param>
        '  ''' <param name="KeyName">The name of the key.</param>
        '  ''' <param name="Value">The value to set.</param>
        '  ''' <param name="FileName">The file to load before setting the value.</param>
        Public Shared Sub SetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal Value As String, ByVal FileName As String)
            ' If FileName does not exist the structure loads empty, so the save writes a file
            ' holding only this key. An empty FileName makes SaveFile throw
            ' FileNotSpecifiedException.
            Dim Temp As New INIFile(FileName)
            Temp.SetValue(SectionName, KeyName, Value)
            Temp.SaveFile()
        End Sub

        '  ''' <summary>
        '  ''' Deletes the section <i>SectionName</i> and all keys in that section
        '  ''' from this structure.  Does nothing if the section is not found.
        '  ''' </summary>
        Public Sub DeleteSection(ByVal SectionName As String)
            Dim Section As Section = Me.FindSection(SectionName)
            ' Only the first section with this name is removed, and any duplicates stay.
            If Section IsNot Nothing Then Me.Sections.Remove(Section)
        End Sub

        '  ''' <summary>
        '  ''' Loads the INI file <i>FileName</i>, deletes the section
        '  ''' <i>SectionName</i>, and saves the file.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to delete.</param>
        '  ''' <param name="FileName">The file to load and save.</param>
        Public Shared Sub DeleteSection(ByVal SectionName As String, ByVal FileName As String)
            ' A missing file loads with no sections, so this writes an empty file.
            Dim Temp As New INIFile(FileName)
            Temp.DeleteSection(SectionName)
            Temp.SaveFile()
        End Sub

        '  ''' <summary>
        '  ''' Deletes the key <i>KeyName</i> from section <i>SectionName</i> in this
        '  ''' structure.  Does nothing if either the section or the key are not found.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to search.</param>
        '  ''' <param name="KeyName">The key to look for.</param>
        Public Sub DeleteKey(ByVal SectionName As String, ByVal KeyName As String)
            Dim Section As Section = Me.FindSection(SectionName)

            If Section IsNot Nothing Then
                Dim Key As Key = Section.FindKey(KeyName)
                ' Only the first matching key is removed.
                If Key IsNot Nothing Then Section.Keys.Remove(Key)
            End If
        End Sub

        '  ''' <summary>
        '  ''' Loads the INI file <i>FileName</i>, deletes the key <i>KeyName</i>
        '  ''' from section <i>SectionName</i>, and saves the INI file.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section in which the key resides.</param>
        '  ''' <param name="KeyName">The key to delete.</param>
        '  ''' <param name="FileName">The INI file to load before deleting the key.</param>
        Public Shared Sub DeleteKey(ByVal SectionName As String, ByVal KeyName As String, ByVal FileName As String)
            Dim Temp As New INIFile(FileName)
            Temp.DeleteKey(SectionName, KeyName)
            Temp.SaveFile()
        End Sub

        '  ''' <summary>
        '  ''' Renames the section <i>SectionName</i> to <i>NewName</i> in this
        '  ''' structure, and merges duplicate sections if a section is renamed
        '  ''' to another section.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to rename.</param>
        '  ''' <param name="NewName">The new name to use.  If set to <b>Nothing</b>,
        '  ''' all sections will be merged, and the first section in the file will
        '  ''' be renamed to Nothing.</param>
        Public Sub RenameSection(ByVal SectionName As String, ByVal NewName As String)
            ' A NewName of Nothing makes this the unnamed section. That section must come first,
            ' because the getter writes no header for it and lines above the first header reload
            ' into it.
            Dim Section As Section = Me.FindSection(SectionName)

            If Section IsNot Nothing Then

                If NewName Is Nothing Then
                    ' Sections(0) exists here because FindSection found a section.
                    If Me.Sections(0).Name IsNot Nothing Then
                        ' Move the section to the first position in the file, and
                        ' change it's name to Nothing.
                        Me.Sections.Remove(Section)
                        ' Remove followed by Insert(0) keeps a single copy in the list.
                        Me.Sections.Insert(0, Section)
                        Section.Name = Nothing
                    Else
                        ' Move the contents of the source section to the destination
                        ' section, since they have the same name (Nothing/Nothing).
                        Me.Sections(0).Keys.AddRange(Section.Keys)
                        ' The removed section's keys now sit in Sections(0), after that section's
                        ' own keys.
                        Me.Sections.Remove(Section)
                    End If
                Else
                    ' Only the name changes. If another section already has NewName, both stay in
                    ' the list and FindSection returns the earlier one.
                    Section.Name = NewName
                End If

            End If

        End Sub

        '  <summary>
        '  ''' Loads the INI file <i>FileName</i>, renames the section
        '  ''' <i>SectionName</i> to <i>NewName</i>, and saves the file.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to rename.</param>
        '  ''' <param name="NewName">The new name to use.</param>
        '  ''' <param name="FileName">The INI file to load and save.</param>
        '  ''' <remarks>See RenameSection for more information.</remarks>
        Public Shared Sub RenameSection(ByVal SectionName As String, ByVal NewName As String, ByVal FileName As String)
            Dim Temp As New INIFile(FileName)
            Temp.RenameSection(SectionName, NewName)
            Temp.SaveFile()
        End Sub

        '  <summary>
        '  ''' Renames the key <i>KeyName</i> to <i>NewName</i> in section
        '  ''' <i>SectionName</i> in this structure.  Does nothing if either the
        '  ''' section or the key are not found.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to search.</param>
        '  ''' <param name="KeyName">The original name for the key.</param>
        '  ''' <param name="NewName">The new name to use for the key.</param>
        Public Sub RenameKey(ByVal SectionName As String, ByVal KeyName As String, ByVal NewName As String)
            Dim Key As Key = Me.FindKey(SectionName, KeyName)
            ' Renaming to a name the section already has leaves two keys, and Section.FindKey
            ' returns the earlier one.
            If Key IsNot Nothing Then Key.Name = NewName
        End Sub

        '  <summary>
        '  ''' Loads the INI file <i>FileName</i>, renames the key <i>KeyName</i>
        '  ''' in section <i>SectionName</i> to <i>NewName</i>, and saves the file.
        '  ''' </summary>
        '  ''' <param name="SectionName">The section to search.</param>
        '  ''' <param name="KeyName">The original name of the key.</param>
        '  ''' <param name="NewName">The new name to use for the key.</param>
        '  ''' <param name="FileName">The INI file to load and save.</param>
        '  ''' <exception cref="FileNotSpecifiedException">If no file was specifed
        '  ''' for either the FileName parameter or the File property.</exception>
        Public Shared Sub RenameKey(ByVal SectionName As String, ByVal KeyName As String, ByVal NewName As String, ByVal FileName As String)
            Dim Temp As New INIFile(FileName)
            Temp.RenameKey(SectionName, KeyName, NewName)
            Temp.SaveFile()
        End Sub

        ' <summary>
        '  ''' <para>This property is for viewing and maintaining the contents of
        '  ''' the INI file in string format.</para>
        '  ''' <para>When GET is called, this property returns a string with the
        '  ''' entire INI file.</para>
        '  ''' <para>When SET is called, this property takes the string passed to
        '  ''' it and parses it into this structure.</para>
        '  ''' <para>This property can be useful for modifying the contents of this
        '  ''' structure in a text box or other similar control.</para>
        '  ''' </summary>
        Public Property Contents() As String
            Get
                ' A section "Net" holding Port=25 and comment "x" writes "[Net]", "Port=25", ";x"
                ' and a blank line. The unnamed section gets no header line.
                Dim ContentBuilder As New StringBuilder

                For Each Section As Section In Me.Sections
                    If Not Section.Name Is Nothing Then
                        ContentBuilder.AppendLine(Me.SectionOpenChar & Section.Name & Me.SectionCloseChar)
                    End If

                    For Each Key As Key In Section.Keys
                        ' Comments keep no Name, so only CommentChar and Value are written.
                        If Key.IsComment Then
                            ContentBuilder.AppendLine(Me.CommentChar & Key.Value)
                        Else
                            ' A Value of Nothing writes as "flag=", so a bare "flag" line reloads
                            ' after a save as key "flag" with an empty Value.
                            ContentBuilder.AppendLine(Key.Name & Me.NameValueDelimChar & Key.Value)
                        End If
                    Next

                    ' Blank lines in the source are dropped on parse; this single blank line per
                    ' section is what the file gets instead.
                    ContentBuilder.AppendLine()

                Next

                Return ContentBuilder.ToString
            End Get

            Set(ByVal Value As String)
                ' Clear runs first, so an empty or Nothing string leaves no sections at all.
                Me.Sections.Clear()

                If String.IsNullOrEmpty(Value) Then
                    Return
                End If

                Using Reader As New StringReader(Value)
                    ' Value is non-empty here, so the first ReadLine never returns Nothing. That
                    ' is why the loop body runs before the Nothing check.
                    Dim Line As String = Reader.ReadLine.Trim
                    Dim Tr As String = Line.Trim
                    Dim Sect As Section = Nothing

                    Do
                        Tr = Line.Trim

                        ' Blank and whitespace-only lines are skipped.
                        If Tr.Length > 0 Then
                            Select Case Tr.Substring(0, 1)
                                Case Me.SectionOpenChar
                                    If Tr.Contains(Me.SectionCloseChar) Then
                                        ' For "[Mail] x", IndexOf(']') is 5 and Substring(1, 4)
                                        ' gives "Mail", so text after the close char is dropped.
                                        ' Spaces inside the brackets are kept: "[ Mail ]" gives "
                                        ' Mail ".
                                        Sect = New Section(Tr.Substring(1, Tr.IndexOf(Me.SectionCloseChar) - 1))
                                    Else
                                        ' A header with no close char takes the rest of the line,
                                        ' so "[Mail" gives "Mail".
                                        Sect = New Section(Tr.Substring(1, Tr.Length - 1))
                                    End If
                                    ' Repeated headers create separate Section objects; they are
                                    ' not merged.
                                    Me.Sections.Add(Sect)

                                Case Me.CommentChar
                                    ' A comment above the first header starts the unnamed section.
                                    If Sect Is Nothing Then
                                        Sect = New Section
                                        Me.Sections.Add(Sect)
                                    End If
                                    ' Substring(1) removes only the first comment char, so ";; x"
                                    ' stores "; x" and writes back as ";; x".
                                    Sect.Keys.Add(New Key(Tr.Substring(1)))

                                Case Else
                                    Dim Name, KeyValue As String

                                    If Tr.Contains(Me.NameValueDelimChar) Then
                                        ' The split is at the first delimiter, and spaces around
                                        ' it are kept: "a = b=c" gives Name "a " and Value " b=c".
                                        Name = Tr.Substring(0, Tr.IndexOf(Me.NameValueDelimChar))
                                        KeyValue = Tr.Substring(Name.Length + 1)
                                    Else
                                        Name = Tr
                                        ' A line without a delimiter becomes a key whose Value is
                                        ' Nothing.
                                        KeyValue = Nothing
                                    End If

                                    If Sect Is Nothing Then
                                        ' Keys above the first header go to a section with Name
                                        ' Nothing, which the getter writes without a header.
                                        Sect = New Section(Nothing)
                                        Me.Sections.Add(Sect)
                                    End If
                                    Sect.Keys.Add(New Key(Name, KeyValue))
                            End Select

                        End If

                        Line = Reader.ReadLine
                    Loop While Not Line Is Nothing

                    Reader.Close()
                End Using
            End Set
        End Property

    End Class

    Public Class Section
        ' List of Key objects associated with this Section.
        Public Keys As New List(Of Key)
        Public Name As String

        Sub New()
        End Sub

        Public Sub New(ByVal SectionName As String)
            Me.Name = SectionName
        End Sub

        ' Gets the key object KeyName from the key collection.  If KeyName
        ' does not exist, Nothing is returned.
        ' Case INsensitive.
        Public Function FindKey(ByVal KeyName As String) As Key

            ' Comment keys have Name Nothing and are skipped, so they never match. Names are
            ' compared after ToLower.
            For Each KeyItem As Key In Me.Keys

                If Not KeyItem.Name Is Nothing Then

                    If KeyItem.Name.ToLower = KeyName.ToLower Then
                        Return KeyItem
                    End If

                End If

            Next

            Return Nothing

        End Function
    End Class

    ''' <summary>
    ''' IsComment decides how Contents writes the key: a comment writes only its Value after the
    ''' comment char.
    ''' </summary>
    Public Class Key
        Public Name As String
        Public Value As String
        Public IsComment As Boolean

        Public Sub New(ByVal KeyName As String, ByVal Value As String)
            Me.Name = KeyName
            Me.Value = Value
            Me.IsComment = False
        End Sub

        ''' <summary>
        ''' The one-argument constructor makes a comment, not a key without a value.
        ''' </summary>
        Public Sub New(ByVal Comment As String)
            Me.Value = Comment
            Me.IsComment = True
        End Sub

        ''' <summary>
        ''' IsComment stays False, and Name and Value stay Nothing until they are set.
        ''' </summary>
        Public Sub New()
            ' Do nothing
        End Sub

    End Class

    ''' <summary>
    ''' Thrown by SaveFile when both the argument and the FileName property are empty.
    ''' </summary>
    Public Class FileNotSpecifiedException
        Inherits Exception

        Public Sub New()
            MyBase.New("A file was not specified for reading or writing. The field 'File' is set to 'Nothing'.")
        End Sub
    End Class

    Friend Class SectionNotFoundException
        Inherits Exception

        Public Sub New(ByVal SectionName As String)
            MyBase.New("The section '" & SectionName & "' was not found.")
        End Sub
    End Class

    Friend Class KeyNotFoundException
        Inherits Exception

        Public Sub New(ByVal KeyName As String)
            MyBase.New("The key '" & KeyName & "' was not found.")
        End Sub
    End Class
End Namespace
