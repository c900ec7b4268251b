Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports MongoDB.Bson
Imports MongoDB.Bson.IO
Imports MongoDB.Bson.Serialization
Imports MongoDB.Driver

' Some files import MongoDB.Driver.Builders, a namespace of the 1.x driver; this empty declaration
' lets those lines stand beside driver 3, where Builders(Of T) is a class.
Namespace Global.MongoDB.Driver.Builders
End Namespace

''' <summary>
''' The project's extension members. Visual Basic can't infer the field type of
''' Builders(Of T).Filter.Eq("field", value) and the like from a field named by a string, so these
''' overloads (field name, value) are picked instead; the value is serialized as the driver would.
''' </summary>
Public Module Extensions
    Private Function bv(value As Object) As BsonValue
        If value Is Nothing Then Return BsonNull.Value
        If TypeOf value Is BsonValue Then Return value
        Dim doc As New BsonDocument
        Using w As New BsonDocumentWriter(doc)
            w.WriteStartDocument()
            w.WriteName("v")
            BsonSerializer.Serialize(w, value.GetType(), value)
            w.WriteEndDocument()
        End Using
        Return doc("v")
    End Function

    Private Function op(Of T)(field As String, o As String, value As BsonValue) As FilterDefinition(Of T)
        Return New BsonDocument(field, If(o Is Nothing, value, New BsonDocument(o, value)))
    End Function

    <Extension()> Public Function Eq(Of T)(b As FilterDefinitionBuilder(Of T), field As String, value As Object) As FilterDefinition(Of T)
        Return op(Of T)(field, Nothing, bv(value))
    End Function
    <Extension()> Public Function Ne(Of T)(b As FilterDefinitionBuilder(Of T), field As String, value As Object) As FilterDefinition(Of T)
        Return op(Of T)(field, "$ne", bv(value))
    End Function
    <Extension()> Public Function Gt(Of T)(b As FilterDefinitionBuilder(Of T), field As String, value As Object) As FilterDefinition(Of T)
        Return op(Of T)(field, "$gt", bv(value))
    End Function
    <Extension()> Public Function Gte(Of T)(b As FilterDefinitionBuilder(Of T), field As String, value As Object) As FilterDefinition(Of T)
        Return op(Of T)(field, "$gte", bv(value))
    End Function
    <Extension()> Public Function Lt(Of T)(b As FilterDefinitionBuilder(Of T), field As String, value As Object) As FilterDefinition(Of T)
        Return op(Of T)(field, "$lt", bv(value))
    End Function
    <Extension()> Public Function Lte(Of T)(b As FilterDefinitionBuilder(Of T), field As String, value As Object) As FilterDefinition(Of T)
        Return op(Of T)(field, "$lte", bv(value))
    End Function
    <Extension()> Public Function [In](Of T)(b As FilterDefinitionBuilder(Of T), field As String, values As IEnumerable) As FilterDefinition(Of T)
        Return op(Of T)(field, "$in", New BsonArray(values.Cast(Of Object).Select(Function(v) bv(v))))
    End Function

    ''' <summary>Eq on an array field: any element equals the value.</summary>
    <Extension()> Public Function Eq(Of T, TItem)(b As FilterDefinitionBuilder(Of T), field As Expression(Of Func(Of T, IEnumerable(Of TItem))), value As TItem) As FilterDefinition(Of T)
        Return b.AnyEq(field, value)
    End Function

    <Extension()> Public Function [Set](Of T)(b As UpdateDefinitionBuilder(Of T), field As String, value As Object) As UpdateDefinition(Of T)
        Return New BsonDocument("$set", New BsonDocument(field, bv(value)))
    End Function
    <Extension()> Public Function [Set](Of T)(u As UpdateDefinition(Of T), field As String, value As Object) As UpdateDefinition(Of T)
        Return Builders(Of T).Update.Combine(u, Builders(Of T).Update.Set(field, value))
    End Function
End Module

Public Module DateExtensions
    ''' <summary>A UTC date as the time in Romania.</summary>
    <Extension()> Public Function toRomanianTime(d As Date) As Date
        Dim tz = TimeZoneInfo.GetSystemTimeZones().FirstOrDefault(Function(z) z.Id = "GTB Standard Time" OrElse z.Id = "Europe/Bucharest")
        Return TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(d, DateTimeKind.Utc), If(tz, TimeZoneInfo.Local))
    End Function
End Module
