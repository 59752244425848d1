''' <summary>
''' Carries one log entry through the ILogItem contract, which covers every property except Summary,
''' so code that sees only ILogItem cannot read it.
''' </summary>
Public Class LogItem
    Implements ILogItem
    Public Property EntityId As String Implements ILogItem.EntityId
    Public Property EntityName As String Implements ILogItem.EntityName
    Public Property Summary As String
    Public Property LogMessage As String Implements ILogItem.LogMessage
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
End Class
