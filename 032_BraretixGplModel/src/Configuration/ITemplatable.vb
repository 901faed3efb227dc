' Accepts a TemplateInfo to load as a template.
Namespace Configuration
Public Interface ITemplatable
    Sub LoadTemplate(info As TemplateInfo)
End Interface

End Namespace
