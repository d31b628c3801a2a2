Imports System.Globalization
Imports System.IO
Imports System.Text

'-------------------------------------------------------------------------------'

''' <summary>
''' Helper class that handle general settings files of any format.
''' It could be configured to accept both global (format <em>Key=Value</em>)
''' or specific settings (format <em>[section-name] Key=Value</em>) or both.
''' </summary>
Partial Public NotInheritable Class IniFile

#Region "Class private members"

  ''' <summary>Valid characters for trailing at start and end of values that are trimmed when read from or writed to the file.</summary>
  Private mTrailChars As Char()

  ''' <summary>Current full path of the (opened) settings file.</summary>
  Private mSettingsPath As String

  ''' <summary>Key prefix of all settings of the current file, taken from the file name or from its first setting.</summary>
  Private mPathKey As String

  ''' <summary>All settings extracted from the current file, including both global and specific settings.</summary>
  Private mSettings As System.Collections.Generic.Dictionary(Of String, IniEntry)

#End Region

#Region "Class constructor"

  ''' <summary>
  ''' Instance constructor for this <see cref="IniFile" /> class.
  ''' Any settings file should be loaded with the <see cref="IniFile.Load" /> method.
  ''' </summary>
  Public Sub New()

    ' The same set trims both ends of every line, name and value on load, and is stripped from
    ' some values on save.
    Me.mTrailChars = EncodedStrings.LoadString(-503798625).ToCharArray()
    Me.Reset()

  End Sub

#End Region

#Region "Class public methods"

  ''' <summary>
  ''' Gets a value that indicates if no settings file path is assigned yet.
  ''' </summary>
  Public Function HasNoSourcePath() As Boolean

    Return (Me.mSettingsPath.Length = 0)

  End Function

  ''' <summary>
  ''' This method clear the current configuration from memory.
  ''' </summary>
  Public Sub Reset()

    Me.mSettingsPath = String.Empty
    Me.mPathKey = String.Empty
    Me.mSettings = New System.Collections.Generic.Dictionary(Of String, IniEntry)

  End Sub

  ''' <summary>
  ''' This method reads an existing settings file.
  ''' </summary>
  ''' <param name="settingsFile">Full path of the settings file to read.</param>
  ''' <returns><c>True</c> if the settings file was read and loaded to memory, or <c>False</c> when some error occurs.</returns>
  ''' <remarks>If the file don't exists or its name and/or path are invalid, it returns <c>False</c>.</remarks>
  Public Function Load(ByVal settingsFile As String) As Boolean

    Dim stream As StreamReader
    Try
      ' Encoding.ASCII turns any byte above 127 into '?', and Save writes ASCII too, so only ASCII
      ' text round-trips. A missing file or bad path fails here and returns False.
      stream = New StreamReader(path:=settingsFile, encoding:=Encoding.ASCII)
    Catch
      Return False
    End Try

    ' The file name suffix selects the format. It picks the comment marker here and in Save, and
    ' in global files values are neither quoted nor checked as numbers.
    Dim globalSetting As Boolean = settingsFile.EndsWith(EncodedStrings.LoadString(-503799303), StringComparison.OrdinalIgnoreCase)
    Dim commentMarker As String
    If globalSetting Then
      commentMarker = EncodedStrings.LoadString(-503799310)
    Else
      commentMarker = EncodedStrings.LoadString(-503799542)
    End If
    Dim section As String = String.Empty
    Dim isValid As Boolean = True

    ' Load adds to any entries already in memory; it does not clear them first.
    Do While (Not stream.EndOfStream)
      Dim line As String = stream.ReadLine()

      If line.Length > 0 Then

        ' Remove all leading and trailing chars and spaces.
        line = line.Trim(Me.mTrailChars)

        If line.Length > 0 Then

          If line.StartsWith(commentMarker, StringComparison.Ordinal) Then

            ' This is a commentary line.
            Dim comment As String = line.Substring(commentMarker.Length).TrimStart(Me.mTrailChars)
            If comment.Length > 0 Then
              ' Comment entries are keyed by the entry count at that point. Only non-empty
              ' comments are stored and blank lines are not stored at all, so Save rebuilds the
              ' spacing itself.
              Me.mSettings.Add(
                key:=Me.mSettings.Count.ToString(provider:=CultureInfo.InvariantCulture),
                value:=New IniEntry(comment))
            End If
            Continue Do

          ElseIf line.StartsWith(EncodedStrings.LoadString(-503799547), StringComparison.Ordinal) Then

            ' New section definition.
            Dim sectionTitle As String = String.Empty
            Dim hasSection As Boolean = False
            If line.EndsWith(EncodedStrings.LoadString(-503799523), StringComparison.Ordinal) Then
              section = line.Substring(1, line.Length - 2)
              hasSection = True
            Else
              ' The trailing part of a Section line could be a commentary.
              Dim commentPos As Integer = line.IndexOf("]"c, Math.Min(2, line.Length))
              If (commentPos >= 2) Then
                ' Text after the closing bracket is accepted only when it starts with the comment
                ' marker; it then becomes the section's comment.
                sectionTitle = line.Substring(commentPos + 1).TrimStart(Me.mTrailChars)
                If sectionTitle.StartsWith(commentMarker, StringComparison.Ordinal) Then
                  sectionTitle = sectionTitle.Substring(commentMarker.Length).TrimStart(Me.mTrailChars)
                  section = line.Substring(1, commentPos - 1)
                  hasSection = True
                End If
              End If
            End If

            If hasSection Then
              section = section.Trim(Me.mTrailChars)
              If (section.Length > 0) Then
                ' A section seen before any setting fixes the prefix to the file name.
                If (Me.mPathKey.Length = 0) Then
                  Me.mPathKey = Path.GetFileNameWithoutExtension(settingsFile)
                End If
                ' Keys are lowercased, so sections and settings match case-insensitively. A second
                ' section whose name differs only in case counts as a duplicate and fails the
                ' load. Setting keys extend this prefix with the key name, which RemoveSection
                ' relies on.
                Dim canonicSection As String = (Me.mPathKey & EncodedStrings.LoadString(-503799531) & section & EncodedStrings.LoadString(-503799531)).ToLowerInvariant()
                If (Not Me.mSettings.ContainsKey(canonicSection)) Then
                  Me.mSettings.Add(key:=canonicSection, value:=New IniEntry(section, sectionTitle))
                  Continue Do
                End If
              End If
            End If

          Else

            ' A setting definition with the form Key=Value.
            Dim equalPos As Integer = line.IndexOf("="c)
            ' Zero means the line starts with the equals sign and has no key; -1 means there is no
            ' equals sign. Both fall through to the invalid-line exit.
            If (equalPos >= 1) Then

              Dim settingKey As String = line.Substring(0, equalPos).TrimEnd(Me.mTrailChars)
              Dim settingValue As String = line.Substring(equalPos + 1).TrimStart(Me.mTrailChars)
              ' Everything after the first comment marker in the value becomes the setting's
              ' comment.
              equalPos = settingValue.IndexOf(commentMarker, StringComparison.Ordinal)
              Dim settingTitle As String
              If equalPos >= 0 Then
                settingTitle = settingValue.Substring(equalPos + commentMarker.Length).TrimStart(Me.mTrailChars)
                settingValue = settingValue.Substring(0, equalPos).TrimEnd(Me.mTrailChars)
              Else
                settingTitle = String.Empty
              End If

              Dim isEncoded As Boolean
              If globalSetting Then
                isEncoded = False
              Else
                isEncoded = settingValue.StartsWith(EncodedStrings.LoadString(-503798416), StringComparison.Ordinal) AndAlso
                            settingValue.EndsWith(EncodedStrings.LoadString(-503798416), StringComparison.Ordinal)

                If isEncoded Then

                  ' This is a special case where we don't perform all validity checks.
                  Dim counter As Integer = 1
                  equalPos = 1
                  Do
                    equalPos = settingValue.IndexOf(EncodedStrings.LoadString(-503798416), equalPos, StringComparison.Ordinal)
                    If (equalPos >= 0) Then
                      counter = counter + 1
                      equalPos = equalPos + 1
                    Else
                      Exit Do
                    End If
                  Loop Until equalPos >= settingValue.Length
                  ' Substring(1, Length - 2) drops one character at each end, which assumes the
                  ' quote marker is a single character. A 6-character value keeps its 4 inner
                  ' characters.
                  If (counter And 1) = 0 Then
                    ' We have an even counter, so the value is correctly quoted.
                    ' First we removes its delimiters.
                    settingValue = settingValue.Substring(1, settingValue.Length - 2)
                  Else
                    isValid = False
                    Exit Do
                  End If

                Else

                  ' The value of the setting can be a single value, or a comma separated list of values.
                  equalPos = settingValue.IndexOf(","c)
                  If (equalPos >= 0) Then
                    ' Has to be a multiple list of values, so we tests each value in it.
                    Dim arrValues As String() = settingValue.Split(New Char() {","c}, StringSplitOptions.None)
                    ' Every comma-separated item must parse as an invariant-culture number or as
                    ' plain hex digits with no 0x prefix. For example, "1.5,2e3,FF" passes, while
                    ' "1,,2" fails because the empty item parses as neither.
                    equalPos = UBound(arrValues, 1)
                    For index As Integer = 0 To equalPos
                      ' Each item must be a number (even with exponent) or a hexadecimal value.
                      If (Not (Double.TryParse(arrValues(index), NumberStyles.Float, CultureInfo.InvariantCulture, New Double())) AndAlso Not (UInt64.TryParse(arrValues(index), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, New UInt64()))) Then
                        ' Invalid item, break the reading.
                        isValid = False
                        Exit Do
                      End If
                    Next
                  Else
                    ' Is not a multiple list, the single value must be a number (even with exponent) or a hexadecimal value.
                    If (Not (Double.TryParse(settingValue, NumberStyles.Float, CultureInfo.InvariantCulture, New Double())) AndAlso Not (UInt64.TryParse(settingValue, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, New UInt64()))) Then
                      ' This is an invalid item, breaks the reading.
                      isValid = False
                      Exit Do
                    End If
                  End If

                End If
              End If

              ' Until a prefix is set, the first setting must be one of two fixed keys. The first
              ' uses its value as the prefix, the second uses the file name. A section line seen
              ' earlier already sets the prefix from the file name, so this check applies only to
              ' settings placed before any section. The setting is then stored under the new
              ' prefix.
              If Me.mPathKey.Length = 0 Then
                ' Only some settings are valid as the first setting of the file.
                If settingKey.Equals(EncodedStrings.LoadString(-503799507), StringComparison.OrdinalIgnoreCase) Then
                  ' The value of this setting is the key prefix.
                  Me.mPathKey = settingValue
                ElseIf settingKey.Equals(EncodedStrings.LoadString(-503799160), StringComparison.OrdinalIgnoreCase) Then
                  ' Gets the file name without extension.
                  Me.mPathKey = Path.GetFileNameWithoutExtension(settingsFile)
                Else
                  isValid = False
                  Exit Do
                End If
              End If
              ' Settings before any section use an empty section name, so their key has two
              ' adjacent separators.
              Dim canonicSetting As String = (Me.mPathKey & EncodedStrings.LoadString(-503799531) & section & EncodedStrings.LoadString(-503799531) & settingKey).ToLowerInvariant()
              If (Not Me.mSettings.ContainsKey(canonicSetting)) Then
                Me.mSettings.Add(key:=canonicSetting, value:=New IniEntry(section, settingKey, settingValue, isEncoded, settingTitle))
                Continue Do
              End If

            End If

          End If

          ' The line don't fits any of expected types, so we breaks the reading.
          isValid = False
          ' Reached by a duplicate section or key, an empty section name, a section line with
          ' non-comment text after the name, or a line with no key before an equals sign.
          Exit Do

        End If

      End If
    Loop

    ' Finished to read the file (successfully or not), so closes it.
    stream.Dispose()

    ' The path is stored only on success, so Save refuses to write after a failed load. A failure
    ' resets the instance, discarding entries added before the bad line.
    If isValid Then
      Me.mSettingsPath = settingsFile
      Return True
    End If

    ' Something is wrong with this file, so we resets it.
    Me.Reset()
    Return False

  End Function

  ''' <summary>
  ''' This method writes all settings from the currently loaded file in memory, to a physical file.
  ''' This is especially useful if one or more settings are added using one of the SetValue overloads.
  ''' </summary>
  ''' <returns><c>True</c> when the file was succesfully writed, or <c>False</c> on any error.</returns>
  Public Function Save() As Boolean

    If (Me.mSettingsPath.Length > 0) Then

      Dim stream As StreamWriter
      Try
        stream = New StreamWriter(Me.mSettingsPath, append:=False, encoding:=Encoding.ASCII)
      Catch
        ' Cannot write with access to this file, perhaps is locked by other application.
        Return False
      End Try

      Dim commentMarker As String
      If (Me.mSettingsPath.EndsWith(EncodedStrings.LoadString(-503799303), StringComparison.OrdinalIgnoreCase)) Then
        commentMarker = EncodedStrings.LoadString(-503799310)
      Else
        commentMarker = EncodedStrings.LoadString(-503799542)
      End If

      Dim itemType As LineKind
      Dim writeTitle As String
      Dim lineCount As Integer = 0

      ' Runs across all settings values.
      For Each setting As System.Collections.Generic.KeyValuePair(Of String, IniEntry) In Me.mSettings
        With setting.Value

          If .IsBlankLine() Then

            stream.WriteLine()
            itemType = LineKind.Blank

          ElseIf .IsCommentLine() Then

            ' A blank line separates a comment block from whatever precedes it, but not
            ' consecutive comments. lineCount guards the first line, where itemType has not been
            ' assigned yet.
            If (lineCount > 0 And Not (itemType = LineKind.Comment)) Then
              stream.WriteLine()
            End If
            stream.WriteLine(commentMarker & EncodedStrings.LoadString(-503792027) & .Comment)
            itemType = LineKind.Comment

          ElseIf .IsSectionLine() Then

            writeTitle = EncodedStrings.LoadString(-503799547) & .SectionName & EncodedStrings.LoadString(-503799523)
            If (.Comment.Length > 0) Then
              writeTitle = writeTitle & EncodedStrings.LoadString(-503792027) & commentMarker & EncodedStrings.LoadString(-503792027) & .Comment
            End If
            ' Every section after the first written line is preceded by a blank line.
            If lineCount > 0 Then
              stream.WriteLine()
            End If
            stream.WriteLine(writeTitle)
            itemType = LineKind.Section

          Else

            writeTitle = .Value
            ' Quoted values get their delimiters back, reversing the strip done by Load.
            If .IsQuoted Then
              writeTitle = EncodedStrings.LoadString(-503798416) & writeTitle & EncodedStrings.LoadString(-503798416)

            ElseIf (writeTitle.Contains(EncodedStrings.LoadString(-503799514))) Then
              For counter As Integer = 0 To UBound(Me.mTrailChars, 1)
                writeTitle = writeTitle.Replace(CStr(Me.mTrailChars(counter)), String.Empty)
              Next
              writeTitle = writeTitle.Replace(EncodedStrings.LoadString(-503799514), EncodedStrings.LoadString(-503799490))
            End If

            If (.Comment.Length > 0) Then
              writeTitle = writeTitle & EncodedStrings.LoadString(-503792027) & commentMarker & EncodedStrings.LoadString(-503792027) & .Comment
            End If
            ' A key that directly follows a comment gets a blank line between them.
            If (lineCount > 0 And itemType = LineKind.Comment) Then
              stream.WriteLine()
            End If
            stream.WriteLine(.KeyName & EncodedStrings.LoadString(-503798423) & writeTitle)
            itemType = LineKind.KeyValue

          End If

        End With
        lineCount += 1
      Next

      stream.Flush()
      stream.Close()

      Return True

    End If

    Return False

  End Function

  ''' <summary>
  ''' This method stores a setting configuration inside the current loaded file or to be part of a new one.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">Value of the setting (can't be empty).</param>
  ''' <param name="encoded">A value that indicates when the value must be encoded (between double-quotes) or not.</param>
  ''' <param name="title">Commentary for the setting.</param>
  ''' <remarks>If the key already exists, its value is replaced with the new one.</remarks>
  Public Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As String, ByVal encoded As Boolean, ByVal title As String)

    ' With no file loaded the prefix is empty and keys start with the separator. title must not be
    ' Nothing, because Save reads Comment.Length on section and key entries.
    Dim canonicSection As String = (Me.mPathKey & EncodedStrings.LoadString(-503799531) & section & EncodedStrings.LoadString(-503799531)).ToLowerInvariant()
    Dim canonicKey As String = canonicSection & key.ToLowerInvariant()
    If (Me.mSettings.ContainsKey(canonicKey)) Then
      With Me.mSettings(canonicKey)
        .Value = value
        ' The comment is replaced too, so the overloads without a title clear an existing comment.
        .IsQuoted = encoded
        .Comment = title
      End With
    Else
      ' The dictionary is rebuilt so the new key lands right after its section entry. Save writes
      ' entries in enumeration order, so the new setting appears first in its section, ahead of
      ' older keys. The empty section has no entry: its new key lands ahead of the first section
      ' line, or at the end when there is none.
      If Me.mSettings.ContainsKey(canonicSection) OrElse section.Length = 0 Then
        Dim newSettings As New System.Collections.Generic.Dictionary(Of String, IniEntry)
        For Each setting As System.Collections.Generic.KeyValuePair(Of String, IniEntry) In Me.mSettings
          If section.Length = 0 AndAlso setting.Value.IsSectionLine() AndAlso Not newSettings.ContainsKey(canonicKey) Then
            newSettings.Add(canonicKey, New IniEntry(section, key, value, encoded, title))
          End If
          newSettings.Add(setting.Key, setting.Value)
          If setting.Key.Equals(canonicSection, StringComparison.Ordinal) Then
            newSettings.Add(canonicKey, New IniEntry(section, key, value, encoded, title))
          End If
        Next
        If Not newSettings.ContainsKey(canonicKey) Then
          newSettings.Add(canonicKey, New IniEntry(section, key, value, encoded, title))
        End If
        Me.mSettings = newSettings
      Else
        ' An unknown section is appended at the end with an empty comment, which keeps
        ' IsSectionLine true for it.
        Me.mSettings.Add(key:=canonicSection, value:=New IniEntry(section, String.Empty))
        Me.mSettings.Add(key:=canonicKey, value:=New IniEntry(section, key, value, encoded, title))
      End If
    End If

  End Sub

  ''' <summary>
  ''' This is an overloaded version that not admit a commentary for the new setting.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">Value of the setting (can't be empty).</param>
  ''' <param name="encoded">A value that indicates when the value must be encoded (between double-quotes) or not.</param>
  ''' <remarks>If the key already exists, its value are replaced with the new one.</remarks>
  Public Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As String, ByVal encoded As Boolean)

    SetValue(section, key, value, encoded, String.Empty)

  End Sub

  ''' <summary>
  ''' This is an overloaded version for Integer values, which are never encoded and have no commentary.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">Value of the setting.</param>
  ''' <remarks>If the key already exists, its value are replaced with the new one.</remarks>
  Public Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As Integer)

    SetValue(section, key, value.ToString(provider:=CultureInfo.InvariantCulture), encoded:=False, title:=String.Empty)

  End Sub

  ''' <summary>
  ''' This is an overloaded version for Float values, which are never encoded and have no commentary.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">Value of the setting.</param>
  ''' <remarks>If the key already exists, its value are replaced with the new one.</remarks>
  Public Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As Single)

    SetValue(section, key, value.ToString(provider:=CultureInfo.InvariantCulture), encoded:=False, title:=String.Empty)

  End Sub

  ''' <summary>
  ''' This method obtains a setting configuration.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">A reference to the string where the value of the setting will be stored.</param>
  ''' <param name="encoded">A reference to the boolean value that indicates if the value of the setting is encoded.</param>
  ''' <returns><c>True</c> if the specified setting path is found, or <c>False</c> if not.</returns>
  Public Function TryGetValue(ByVal section As String, ByVal key As String, ByRef value As String, ByRef encoded As Boolean) As Boolean

    If (Me.mSettings.Count > 0) Then

      Dim canonicKey As String = (Me.mPathKey & EncodedStrings.LoadString(-503799531) & section & EncodedStrings.LoadString(-503799531) & key).ToLowerInvariant()

      Dim result As Boolean = Me.mSettings.ContainsKey(canonicKey)
      If result Then
        With Me.mSettings(canonicKey)
          value = .Value
          encoded = .IsQuoted
        End With
      End If

      Return result

    End If

    Return False

  End Function

  ''' <summary>
  ''' This is an overloaded version that only returns values for setting found in memory and with an <c>False</c> encoding value.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">A reference to the integer value where the value of the setting will be stored.</param>
  ''' <returns><c>True</c> if the specified setting path is found, or <c>False</c> if not.</returns>
  Public Function TryGetValue(ByVal section As String, ByVal key As String, ByRef value As Integer) As Boolean

    Dim encoded As Boolean
    Dim text As String = Nothing
    ' Quoted values are never parsed as numbers. When the key is missing, value stays unchanged;
    ' when it is found but does not parse, Integer.TryParse sets it to 0.
    Return (TryGetValue(section, key, text, encoded) _
         AndAlso Not encoded AndAlso Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, value))

  End Function

  ''' <summary>
  ''' This is an overloaded version that only returns values for setting found in memory and with an <c>False</c> encoding value.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <param name="value">A reference to the float value where the value of the setting will be stored.</param>
  ''' <returns><c>True</c> if the specified setting path is found, or <c>False</c> if not.</returns>
  Public Function TryGetValue(ByVal section As String, ByVal key As String, ByRef value As Single) As Boolean

    Dim encoded As Boolean
    Dim text As String = Nothing
    ' Quoted values are never parsed as numbers. When found but unparsable, Single.TryParse sets
    ' value to 0.
    Return (TryGetValue(section, key, text, encoded) _
         AndAlso Not encoded AndAlso Single.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value))

  End Function

  ''' <summary>
  ''' This method removes a setting previously added to the actual structure for settings in memory.
  ''' </summary>
  ''' <param name="section">Name of the section of the setting.</param>
  ''' <param name="key">Name of the setting (can't be empty).</param>
  ''' <returns><c>True</c> if the setting was found and removed, <c>False</c> if don't exists or cannot be removed.</returns>
  ''' <remarks>To take effect the file must be written with the <see cref="IniFile.Save" /> method, otherwise will be lost.</remarks>
  Public Function RemoveValue(ByVal section As String, ByVal key As String) As Boolean

    If Me.mSettings.Count > 0 Then

      Dim canonicKey As String = (Me.mPathKey & EncodedStrings.LoadString(-503799531) & section & EncodedStrings.LoadString(-503799531) & key).ToLowerInvariant()
      ' Only the key entry goes; its section line stays even if it is left empty.
      Return Me.mSettings.Remove(canonicKey)

    End If

    Return False

  End Function

  ''' <summary>
  ''' This method removes a section with all its setting previously added to the actual structure for settings in memory.
  ''' </summary>
  ''' <param name="section">Name of the section to be removed.</param>
  ''' <returns><c>True</c> if the section was found and removed, <c>False</c> if don't exists or cannot be removed.</returns>
  ''' <remarks>To take effect the file must be written with the <see cref="IniFile.Save" /> method, otherwise will be lost.</remarks>
  Public Function RemoveSection(ByVal section As String) As Boolean

    If (Me.mSettings.Count > 0) Then

      Dim canonicSection As String = (Me.mPathKey & EncodedStrings.LoadString(-503799531) & section & EncodedStrings.LoadString(-503799531)).ToLowerInvariant()
      Dim newSettings As New System.Collections.Generic.Dictionary(Of String, IniEntry)
      For Each setting As System.Collections.Generic.KeyValuePair(Of String, IniEntry) In Me.mSettings
        ' The section prefix ends with the separator, so removing one section does not remove
        ' another whose name merely begins with the same text. The section entry and every key
        ' under it share this prefix and are dropped together.
        If (Not setting.Key.StartsWith(canonicSection, StringComparison.Ordinal)) Then
          newSettings.Add(setting.Key, setting.Value)
        End If
      Next

      Dim result As Boolean = (Me.mSettings.Count > newSettings.Count)
      Me.mSettings = newSettings
      Return result

    End If

    Return False

  End Function

#End Region

End Class

'-------------------------------------------------------------------------------'

Public NotInheritable Class IniEntry

#Region "Class public fields"

  Public SectionName As String
  Public KeyName As String
  Public Value As String
  Public IsQuoted As Boolean
  Public Comment As String

#End Region

#Region "Class public methods"

  Public Sub New()
  End Sub

  Public Sub New(ByVal commentText As String)
    Me.Comment = commentText
  End Sub

  Public Sub New(ByVal sectionText As String, ByVal commentText As String)
    Me.SectionName = sectionText
    Me.Comment = commentText
  End Sub

  Public Sub New(ByVal sectionText As String, ByVal keyText As String, ByVal valueText As String, ByVal quoted As Boolean, ByVal commentText As String)
    Me.SectionName = sectionText
    Me.KeyName = keyText
    Me.Value = valueText
    Me.IsQuoted = quoted
    Me.Comment = commentText
  End Sub

  ' Get the type of line stored in this structure.
  Public Function IsBlankLine() As Boolean
    ' The line kind depends only on which fields are Nothing; the parameterless constructor gives
    ' a blank line. Save tests blank, comment and section in that order and writes anything else
    ' as a key line.
    Return (Me.SectionName Is Nothing AndAlso Me.KeyName Is Nothing AndAlso Me.Value Is Nothing AndAlso Me.Comment Is Nothing)
  End Function

  Public Function IsCommentLine() As Boolean
    Return (Me.SectionName Is Nothing AndAlso Me.KeyName Is Nothing AndAlso Me.Value Is Nothing AndAlso Me.Comment IsNot Nothing)
  End Function

  Public Function IsSectionLine() As Boolean
    Return (Me.SectionName IsNot Nothing AndAlso Me.KeyName Is Nothing AndAlso Me.Value Is Nothing AndAlso Me.Comment IsNot Nothing)
  End Function

  Public Function IsKeyValueLine() As Boolean
    Return (Me.SectionName IsNot Nothing AndAlso Me.KeyName IsNot Nothing AndAlso Me.Value IsNot Nothing AndAlso Me.Comment IsNot Nothing)
  End Function

#End Region

End Class

'-------------------------------------------------------------------------------'
