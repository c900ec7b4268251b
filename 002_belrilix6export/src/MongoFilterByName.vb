Imports System.Runtime.CompilerServices
Imports MongoDB.Driver

' Form1.8.vb imports MongoDB.Driver.Builders, a namespace of the 1.x driver; this empty
' declaration lets that line stand beside driver 3, where Builders(Of T) is a class.
Namespace Global.MongoDB.Driver.Builders
End Namespace

''' <summary>
''' Filters by field name, as Form1 writes them (Filter.Eq("cui", id)): Visual Basic cannot infer
''' the field type of the driver's FieldDefinition overloads from a String, so these take the name
''' and the value and hand on to them.
''' </summary>
Module FilterByName

    <Extension>
    Public Function Eq(Of TDocument, TField)(b As FilterDefinitionBuilder(Of TDocument), field As String, value As TField) As FilterDefinition(Of TDocument)
        Return b.Eq(New StringFieldDefinition(Of TDocument, TField)(field), value)
    End Function

    <Extension>
    Public Function Ne(Of TDocument, TField)(b As FilterDefinitionBuilder(Of TDocument), field As String, value As TField) As FilterDefinition(Of TDocument)
        Return b.Ne(New StringFieldDefinition(Of TDocument, TField)(field), value)
    End Function

    <Extension>
    Public Function Gt(Of TDocument, TField)(b As FilterDefinitionBuilder(Of TDocument), field As String, value As TField) As FilterDefinition(Of TDocument)
        Return b.Gt(New StringFieldDefinition(Of TDocument, TField)(field), value)
    End Function

    <Extension>
    Public Function Gte(Of TDocument, TField)(b As FilterDefinitionBuilder(Of TDocument), field As String, value As TField) As FilterDefinition(Of TDocument)
        Return b.Gte(New StringFieldDefinition(Of TDocument, TField)(field), value)
    End Function

    <Extension>
    Public Function Lt(Of TDocument, TField)(b As FilterDefinitionBuilder(Of TDocument), field As String, value As TField) As FilterDefinition(Of TDocument)
        Return b.Lt(New StringFieldDefinition(Of TDocument, TField)(field), value)
    End Function

    <Extension>
    Public Function [In](Of TDocument, TField)(b As FilterDefinitionBuilder(Of TDocument), field As String, values As IEnumerable(Of TField)) As FilterDefinition(Of TDocument)
        Return b.In(New StringFieldDefinition(Of TDocument, TField)(field), values)
    End Function

End Module
