''' <summary>
''' Entity kinds; Entity's constructor builds mappings only for Account, Contact and Lead.
''' </summary>
Public Enum EntityName
    Contact
    Lead
    Account

    Annotation
End Enum
