''' <summary>
''' Four properties by which CurrentUser and CurrentUserEmail identify themselves as entities.
''' </summary>
Public Interface ILogItem
    Property EntityId() As String
    Property EntityName() As String
    Property LogMessage() As String
    Property IsDependent() As Boolean
End Interface
