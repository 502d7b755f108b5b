' Kinds of template value that TemplateWertParser recognizes and builds.
Namespace SELVOLIO_Konfigurationstool
Public Enum TemplateWertQuelle As Integer
    FesterWert = 0
    Prompt = 1
    Standardvariable = 2
End Enum
End Namespace
