''' <summary>
''' How clsItemReplace fills a placeholder: $(Field) as it is, $(Field(i,len)) line i cut to len characters,
''' $(Field(i,'sep')) part i split at sep.
''' </summary>
Public Enum enumReplaceType
  Normal
  StrFromLine
  StrToLine
End Enum
