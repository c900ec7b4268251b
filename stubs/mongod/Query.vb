' Stand-in for the MongoDB server: query matching, BSON ordering, sort, projection and the
' update document ($set or whole-document replacement), following MongoDB's semantics.
Imports System.Text.RegularExpressions
Imports MongoDB.Bson

Public Module Query
    ' MongoDB's order of BSON types: all numbers compare together, so do strings and symbols.
    Function Rank(v As BsonValue) As Integer
        Select Case v.BsonType
            Case BsonType.MinKey : Return 1
            Case BsonType.Null, BsonType.Undefined : Return 2
            Case BsonType.Int32, BsonType.Int64, BsonType.Double, BsonType.Decimal128 : Return 3
            Case BsonType.String, BsonType.Symbol : Return 4
            Case BsonType.Document : Return 5
            Case BsonType.Array : Return 6
            Case BsonType.Binary : Return 7
            Case BsonType.ObjectId : Return 8
            Case BsonType.Boolean : Return 9
            Case BsonType.DateTime : Return 10
            Case BsonType.Timestamp : Return 11
            Case BsonType.RegularExpression : Return 12
            Case BsonType.MaxKey : Return 100
            Case Else : Return 13
        End Select
    End Function

    Function Cmp(a As BsonValue, b As BsonValue) As Integer
        Dim ra = Rank(a), rb = Rank(b)
        If ra <> rb Then Return ra.CompareTo(rb)
        Select Case ra
            Case 3
                If (a.IsInt32 OrElse a.IsInt64) AndAlso (b.IsInt32 OrElse b.IsInt64) Then Return a.ToInt64().CompareTo(b.ToInt64())
                If a.IsDecimal128 OrElse b.IsDecimal128 Then
                    Try
                        Return a.ToDecimal().CompareTo(b.ToDecimal())
                    Catch ex As OverflowException
                    End Try
                End If
                ' An Int64 against a Double is compared as two doubles here, so longs beyond 2^53
                ' can compare equal to nearby values; MongoDB compares mixed numeric types
                ' exactly.
                Return a.ToDouble().CompareTo(b.ToDouble())
            Case 4
                Return Math.Sign(String.CompareOrdinal(a.ToString(), b.ToString()))
            Case 5
                Dim x = a.AsBsonDocument, y = b.AsBsonDocument
                For i = 0 To Math.Min(x.ElementCount, y.ElementCount) - 1
                    Dim ex = x.GetElement(i), ey = y.GetElement(i)
                    Dim r = Rank(ex.Value).CompareTo(Rank(ey.Value))
                    If r = 0 Then r = Math.Sign(String.CompareOrdinal(ex.Name, ey.Name))
                    If r = 0 Then r = Cmp(ex.Value, ey.Value)
                    If r <> 0 Then Return r
                Next
                Return x.ElementCount.CompareTo(y.ElementCount)
            Case 6
                Dim x = a.AsBsonArray, y = b.AsBsonArray
                For i = 0 To Math.Min(x.Count, y.Count) - 1
                    Dim r = Cmp(x(i), y(i))
                    If r <> 0 Then Return r
                Next
                Return x.Count.CompareTo(y.Count)
            Case 7
                Dim x = a.AsBsonBinaryData, y = b.AsBsonBinaryData
                If x.Bytes.Length <> y.Bytes.Length Then Return x.Bytes.Length.CompareTo(y.Bytes.Length)
                If x.SubType <> y.SubType Then Return CInt(x.SubType).CompareTo(CInt(y.SubType))
                For i = 0 To x.Bytes.Length - 1
                    If x.Bytes(i) <> y.Bytes(i) Then Return x.Bytes(i).CompareTo(y.Bytes(i))
                Next
                Return 0
            Case 8 : Return a.AsObjectId.CompareTo(b.AsObjectId)
            Case 9 : Return a.AsBoolean.CompareTo(b.AsBoolean)
            Case 10 : Return a.AsBsonDateTime.MillisecondsSinceEpoch.CompareTo(b.AsBsonDateTime.MillisecondsSinceEpoch)
            Case 11 : Return a.AsBsonTimestamp.Value.CompareTo(b.AsBsonTimestamp.Value)
            Case 12
                Dim r = Math.Sign(String.CompareOrdinal(a.AsBsonRegularExpression.Pattern, b.AsBsonRegularExpression.Pattern))
                If r <> 0 Then Return r
                Return Math.Sign(String.CompareOrdinal(a.AsBsonRegularExpression.Options, b.AsBsonRegularExpression.Options))
            Case Else : Return 0
        End Select
    End Function

    Function Match(doc As BsonDocument, q As BsonDocument) As Boolean
        For Each el In q
            Select Case el.Name
                Case "$and"
                    If Not el.Value.AsBsonArray.All(Function(s) Match(doc, s.AsBsonDocument)) Then Return False
                Case "$or"
                    If Not el.Value.AsBsonArray.Any(Function(s) Match(doc, s.AsBsonDocument)) Then Return False
                Case "$nor"
                    If el.Value.AsBsonArray.Any(Function(s) Match(doc, s.AsBsonDocument)) Then Return False
                Case "$comment"
                Case Else
                    ' Only $and, $or, $nor and $comment are known at the top level here; MongoDB
                    ' also accepts $expr, $where, $text and $jsonSchema, which get BadValue from
                    ' this stub.
                    If el.Name.StartsWith("$") Then Throw New CmdError(2, "BadValue", "unknown top level operator: " & el.Name)
                    Dim vals As New List(Of BsonValue)
                    Resolve(doc, el.Name.Split("."c), 0, vals)
                    If Not MatchValues(vals, el.Value) Then Return False
            End Select
        Next
        Return True
    End Function

    ' The values found at a dotted path; a path goes through arrays into their documents.
    Sub Resolve(v As BsonValue, parts As String(), i As Integer, out As List(Of BsonValue))
        If i = parts.Length Then
            out.Add(v)
        ElseIf v.IsBsonDocument Then
            Dim x As BsonValue = Nothing
            If v.AsBsonDocument.TryGetValue(parts(i), x) Then Resolve(x, parts, i + 1, out)
        ElseIf v.IsBsonArray Then
            Dim idx As Integer
            If Integer.TryParse(parts(i), idx) Then
                ' A numeric part only indexes the array here; MongoDB also matches array elements
                ' that are documents with a field of that name.
                If idx >= 0 AndAlso idx < v.AsBsonArray.Count Then Resolve(v.AsBsonArray(idx), parts, i + 1, out)
            Else
                For Each e In v.AsBsonArray
                    If e.IsBsonDocument Then Resolve(e, parts, i, out)
                Next
            End If
        End If
    End Sub

    Function First(d As BsonDocument, path As String) As BsonValue
        Dim vals As New List(Of BsonValue)
        Resolve(d, path.Split("."c), 0, vals)
        Return If(vals.Count = 0, BsonNull.Value, vals(0))
    End Function

    Function IsOps(v As BsonValue) As Boolean
        Return v.IsBsonDocument AndAlso v.AsBsonDocument.ElementCount > 0 AndAlso v.AsBsonDocument.GetElement(0).Name.StartsWith("$")
    End Function

    ' Values plus the elements of array values (how equality and comparisons see arrays).
    Private Function Expand(vals As List(Of BsonValue)) As List(Of BsonValue)
        Dim r As New List(Of BsonValue)
        For Each v In vals
            r.Add(v)
            If v.IsBsonArray Then r.AddRange(v.AsBsonArray)
        Next
        Return r
    End Function

    Function MatchValues(vals As List(Of BsonValue), cond As BsonValue) As Boolean
        If Not IsOps(cond) Then Return EqAny(vals, cond)
        Dim cd = cond.AsBsonDocument
        For Each el In cd
            If el.Name <> "$options" AndAlso Not OpMatch(vals, el.Name, el.Value, cd) Then Return False
        Next
        Return True
    End Function

    Private Function EqAny(vals As List(Of BsonValue), arg As BsonValue) As Boolean
        If arg.IsBsonNull AndAlso vals.Count = 0 Then Return True
        For Each v In Expand(vals)
            If arg.IsBsonRegularExpression Then
                If RxMatch(v, arg.AsBsonRegularExpression) Then Return True
            ElseIf Rank(v) = Rank(arg) AndAlso Cmp(v, arg) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function OpMatch(vals As List(Of BsonValue), op As String, arg As BsonValue, cd As BsonDocument) As Boolean
        Select Case op
            Case "$eq" : Return EqAny(vals, arg)
            Case "$ne" : Return Not EqAny(vals, arg)
            Case "$in" : Return arg.AsBsonArray.Any(Function(x) EqAny(vals, x))
            Case "$nin" : Return Not arg.AsBsonArray.Any(Function(x) EqAny(vals, x))
            Case "$gt", "$gte", "$lt", "$lte"
                For Each v In Expand(vals)
                    If Rank(v) = Rank(arg) Then
                        Dim c = Cmp(v, arg)
                        If (op = "$gt" AndAlso c > 0) OrElse (op = "$gte" AndAlso c >= 0) OrElse (op = "$lt" AndAlso c < 0) OrElse (op = "$lte" AndAlso c <= 0) Then Return True
                    End If
                Next
                Return False
            Case "$exists" : Return (vals.Count > 0) = arg.ToBoolean()
            Case "$size" : Return vals.Any(Function(v) v.IsBsonArray AndAlso v.AsBsonArray.Count = arg.ToInt32())
            Case "$regex"
                Dim rx = If(arg.IsBsonRegularExpression, arg.AsBsonRegularExpression, New BsonRegularExpression(arg.AsString, cd.GetValue("$options", "").AsString))
                Return Expand(vals).Any(Function(v) RxMatch(v, rx))
            ' A plain value after $not becomes a negated equality here, whereas MongoDB refuses it
            ' with an error asking for a regex or a document.
            Case "$not" : Return Not MatchValues(vals, arg)
            Case "$elemMatch"
                Dim q = arg.AsBsonDocument
                Dim valueOps = IsOps(q) AndAlso Not {"$and", "$or", "$nor"}.Contains(q.GetElement(0).Name)
                Return vals.Any(Function(v) v.IsBsonArray AndAlso v.AsBsonArray.Any(
                    Function(e) If(valueOps, MatchValues(New List(Of BsonValue) From {e}, q), e.IsBsonDocument AndAlso Match(e.AsBsonDocument, q))))
            Case Else
                ' Operators such as $all, $type, $mod and $expr end here with BadValue, though
                ' MongoDB supports them.
                Throw New CmdError(2, "BadValue", "unknown operator: " & op)
        End Select
    End Function

    Private Function RxMatch(v As BsonValue, rx As BsonRegularExpression) As Boolean
        If Not v.IsString Then Return v.IsBsonRegularExpression AndAlso v.Equals(rx)
        Dim o = RegexOptions.CultureInvariant
        For Each ch In rx.Options
            Select Case ch
                Case "i"c : o = o Or RegexOptions.IgnoreCase
                Case "m"c : o = o Or RegexOptions.Multiline
                Case "s"c : o = o Or RegexOptions.Singleline
                Case "x"c : o = o Or RegexOptions.IgnorePatternWhitespace
            End Select
        Next
        Return Regex.IsMatch(v.AsString, rx.Pattern, o)
    End Function

    Function Filter(c As Coll, q As BsonDocument) As List(Of BsonDocument)
        If c Is Nothing Then Return New List(Of BsonDocument)
        Return c.Docs.Where(Function(d) Match(d, q)).ToList()
    End Function

    Private Class DocComparer
        Implements IComparer(Of BsonDocument)
        Public Spec As BsonDocument
        Public Function Compare(x As BsonDocument, y As BsonDocument) As Integer Implements IComparer(Of BsonDocument).Compare
            For Each el In Spec
                ' An array field sorts by the whole array here, since First gives the first
                ' resolved value rather than an element; MongoDB sorts ascending by an array's
                ' smallest element and descending by its largest.
                Dim r = Cmp(First(x, el.Name), First(y, el.Name))
                If r <> 0 Then Return If(el.Value.ToDouble() < 0, -r, r)
            Next
            Return 0
        End Function
    End Class

    ' Stable sort on several keys ({field: 1 or -1, ...}).
    Function SortDocs(docs As List(Of BsonDocument), spec As BsonDocument) As List(Of BsonDocument)
        Return docs.OrderBy(Function(d) d, New DocComparer With {.Spec = spec}).ToList()
    End Function

    Private Function Truthy(v As BsonValue) As Boolean
        If v.IsBoolean Then Return v.AsBoolean
        If v.IsNumeric Then Return v.ToDouble() <> 0
        Return True
    End Function

    ' Inclusion ({a: 1, ...}) or exclusion ({a: 0, ...}) projection; _id is kept unless {_id: 0}.
    Function Project(d As BsonDocument, spec As BsonDocument) As BsonDocument
        Dim fields = spec.Elements.Where(Function(e) e.Name <> "_id").ToList()
        Dim keepId = Not spec.Contains("_id") OrElse Truthy(spec("_id"))
        ' Mixing included and excluded fields is not refused: any truthy field makes this an
        ' inclusion and the zero fields are dropped, while MongoDB rejects such a projection.
        Dim incl = If(fields.Count = 0, spec.Contains("_id") AndAlso keepId, fields.Any(Function(e) Truthy(e.Value)))
        If incl Then
            Dim r As New BsonDocument
            If keepId AndAlso d.Contains("_id") Then r("_id") = d("_id")
            For Each e In fields
                Dim vals As New List(Of BsonValue)
                Resolve(d, e.Name.Split("."c), 0, vals)
                ' A path through an array keeps only its first resolved value, stored under plain
                ' documents; MongoDB keeps the field inside each array element.
                If vals.Count > 0 Then SetPath(r, e.Name, vals(0))
            Next
            Return r
        End If
        Dim x = d.DeepClone().AsBsonDocument
        For Each e In fields
            RemovePath(x, e.Name)
        Next
        If Not keepId Then x.Remove("_id")
        Return x
    End Function

    Private Sub RemovePath(d As BsonDocument, path As String)
        Dim i = path.IndexOf("."c)
        If i < 0 Then
            d.Remove(path)
            Return
        End If
        Dim x As BsonValue = Nothing
        If d.TryGetValue(path.Substring(0, i), x) AndAlso x.IsBsonDocument Then RemovePath(x.AsBsonDocument, path.Substring(i + 1))
    End Sub

    ' Sets a dotted path, creating the missing documents on the way (numbers index arrays).
    Sub SetPath(d As BsonDocument, path As String, v As BsonValue)
        Dim parts = path.Split("."c)
        Dim cur As BsonValue = d
        For i = 0 To parts.Length - 1
            Dim last = (i = parts.Length - 1)
            If cur.IsBsonArray Then
                Dim a = cur.AsBsonArray, idx = Integer.Parse(parts(i))
                While a.Count <= idx
                    a.Add(BsonNull.Value)
                End While
                If last Then
                    a(idx) = v
                ElseIf Not (a(idx).IsBsonDocument OrElse a(idx).IsBsonArray) Then
                    a(idx) = New BsonDocument
                End If
                cur = a(idx)
            Else
                Dim cd = cur.AsBsonDocument
                If last Then
                    cd(parts(i)) = v
                ElseIf Not cd.Contains(parts(i)) Then
                    cd(parts(i)) = New BsonDocument
                End If
                cur = cd(parts(i))
            End If
        Next
    End Sub

    ' The document that results from applying an update: operators ($set) or a replacement.
    Function ApplyUpdate(d As BsonDocument, upd As BsonDocument) As BsonDocument
        If Not IsOps(upd) Then
            Dim r As New BsonDocument
            ' A replacement that carries a different _id silently keeps the stored one here;
            ' MongoDB fails the update because _id is immutable.
            If d.Contains("_id") Then
                r("_id") = d("_id")
            ElseIf upd.Contains("_id") Then
                r("_id") = upd("_id")
            End If
            For Each el In upd
                If el.Name <> "_id" Then r.Add(el)
            Next
            Return r
        End If
        Dim x = d.DeepClone().AsBsonDocument
        For Each op In upd
            Select Case op.Name
                Case "$set"
                    For Each el In op.Value.AsBsonDocument
                        SetPath(x, el.Name, el.Value)
                    Next
                Case Else
                    ' Every update operator but $set, such as $inc, $unset or $push, fails here
                    ' with FailedToParse; MongoDB supports them.
                    Throw New CmdError(9, "FailedToParse", "Unknown modifier: " & op.Name)
            End Select
        Next
        Return x
    End Function

    ' The equality conditions of a filter, as the start of an upserted document.
    Sub Seed(q As BsonDocument, into As BsonDocument)
        For Each el In q
            If el.Name = "$and" Then
                For Each s In el.Value.AsBsonArray
                    Seed(s.AsBsonDocument, into)
                Next
            ElseIf Not el.Name.StartsWith("$") Then
                If Not IsOps(el.Value) AndAlso Not el.Value.IsBsonRegularExpression Then
                    SetPath(into, el.Name, el.Value)
                ElseIf IsOps(el.Value) AndAlso el.Value.AsBsonDocument.Contains("$eq") Then
                    SetPath(into, el.Name, el.Value("$eq"))
                End If
            End If
        Next
    End Sub
End Module
