''' <summary>
''' Base class for query parameter objects. It tags each instance with its runtime type name as
''' QueryName, marks it as query parameters and defaults Take to 40. Its export check walks the
''' public properties by reflection, skipping those of ParamsHelper. It reports each property marked
''' RequiredForExport that has no parameter value.
''' </summary>
Public Class MyQueryParams
    Inherits ParamsHelper
    Public Sub New()
        ' Me.GetType resolves to the derived type, so a BlobFileQuery gets the QueryName
        ' "BlobFileQuery".
        QueryName = Me.GetType.Name
        IsQueryParams = True
        Take = 40
    End Sub
    <ToExport(SQLIgnore:=True)>
    Public Property EIPN As String
    <ToExport(SQLIgnore:=True)>
    Public Property ENPN As String
    Overridable Function ExportCanRunOnApi() As Boolean
        Return True
    End Function
    Public Function ValidateForExport() As Dictionary(Of String, String())
        Dim validation As New Dictionary(Of String, String())
        ' Property names of ParamsHelper are skipped below, so only properties declared on this
        ' class and its subclasses are checked.
        Dim helperProps = GetType(ParamsHelper).GetProperties
        Dim helperPropsStringList = helperProps.Select(Function(e) e.Name).ToList
        Dim props = Me.GetType.GetProperties
        For Each prop In props
            If helperPropsStringList.Contains(prop.Name) Then Continue For
            ' A property without the ToExport attribute falls back to a freshly constructed
            ' ToExport, whose RequiredForExport setting then decides whether it is checked.
            Dim toExportAttr As New ToExport
            Dim attributes() = prop.GetCustomAttributes(GetType(ToExport), True)
            If attributes.Length > 0 Then
                toExportAttr = attributes(0)
            End If
            If Not toExportAttr.RequiredForExport Then Continue For
            Dim propertyHasValue = False
            ' Presence is judged by HasParameter and Parameters under the property's name, not by
            ' reading the property itself.
            If HasParameter(prop.Name) AndAlso Parameters(prop.Name) IsNot Nothing Then
                propertyHasValue = True
            End If
            ' RFECancelProperty names another parameter. If that parameter has a value, the
            ' required property is treated as satisfied.
            If Not IsNullString(toExportAttr.RFECancelProperty) AndAlso HasParameter(toExportAttr.RFECancelProperty) AndAlso
                Parameters(toExportAttr.RFECancelProperty) IsNot Nothing Then
                propertyHasValue = True
            End If
            If Not propertyHasValue Then
                ' Each failing property maps to a one-element array holding "RequiredForExport".
                ' An empty dictionary means the check passed.
                validation.Add(prop.Name, (New List(Of String) From {"RequiredForExport"}).ToArray)
            End If
        Next
        Return validation
    End Function
    <ToExport(SQLIgnore:=True)>
    Public Property Search As String
    Public Function HasSearch() As Boolean
        Return Not IsNullString(Search)
    End Function
    Public Sub ConvertToClientFormat()
        FillDic()
    End Sub
    <ToExport(SQLIgnore:=True)>
    Public Property WorkerTaskId As Integer?
End Class
