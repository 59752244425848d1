''' <summary>
''' API route namespaces that query classes name through NameOf; the name is sent as the query namespace.
''' </summary>
Public Enum QueryNamespaceEnum
    Companies
    Contacts
    SubmissionSettings
    SubmissionTypes
End Enum
