Partial Public NotInheritable Class IniFile

  ''' <summary>Kind of the last line written by Save, which decides the blank lines between entries.</summary>
  Private Enum LineKind
    Blank
    Comment
    Section
    KeyValue
  End Enum

End Class
