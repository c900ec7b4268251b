' Pulls date filters out of a search query string: relative phrases in Romanian or English (today,
' last week, the next N days and the like), explicit date-time and date ranges, and single dates.
' Each recognised expression sets the shared vstart/vstop pair and then calls dtivadd. The matched
' text is then removed from the ByRef qq and highlighted dark red on white in the rich text box
' tb. Range patterns run before single-date patterns, so a range's endpoints are already gone from
' qq when the single-date regexes scan it. The ByRef f, and the class's field member, receive the
' column name, which is either passed in or chosen from Form1.ttb.
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Partial Public Class tbfilters

        ''' <summary>
        ''' qq is ByRef, so the caller gets the query back with every recognised date expression
        ''' removed; f is ByRef too and returns the column name chosen when none was passed.
        ''' </summary>
        Sub dateqq(ByRef qq As String, Optional ByRef f As String = "")
            If f = "" Then
                ' Maps the current Form1.ttb code to a date column; an unlisted code leaves f
                ' empty, so field becomes empty and the trailing space-highlighting block is
                ' skipped.
                Select Case My.Forms.Form1.ttb
                    Case "ac"
                        f = "data_init"
                    Case "em", "et", "sp", "lg"
                        f = "data"
                    Case "de", "tr", "fa"
                        f = "recip_data"
                    Case Else
                End Select
            Else
                ' Runs only when the caller supplied f; RichTextBox.Find selects the first
                ' occurrence of the whole query, and the back colour applies to that selection.
                If tb.Find(qq) <> -1 Then
                    tb.SelectionBackColor = Color.LightPink
                End If
            End If
            field = f

            ' All relative phrases below are computed from this one value, so every interval in a
            ' single call shares the same "today".
            Dim today = DateExtensions.toRomanianTime(DateTime.Today)
            Dim m As Match

            'day interval , time interval
            m = New Regex("\b(azi|astazi|astăzi|today|" _
                          & "ieri|acum 1 zi|acum o zi|yesterday|" _
                          & "maine|mâine|tomorrow|peste 1 zi|peste o zi|" _
                          & "săptămâna aceasta|săptămâna asta|saptamana aceasta|saptamana asta|" _
                          & "saptamana trecuta|săptămâna trecută|saptamana viitoare|săptămâna viitoare|" _
                          & "luna aceasta|luna asta|luna trecuta|luna trecută|luna viitoare|" _
                          & "ultimele \d{1,2} zile|următoarele \d{1,2} zile|urmatoarele \d{1,2} zile|" _
                          & "acum \d{1,2} zile|peste \d{1,2} zile)\b", _
                          RegexOptions.IgnoreCase).Match(qq)
            ' Select Case compares the lower-cased match, which together with
            ' RegexOptions.IgnoreCase makes phrases such as "AZI" or "Ieri" match regardless of
            ' case.
            While m.Success
                Select Case m.Groups(1).Value.ToLower
                    Case "azi", "astazi", "astăzi", "today"
                        vstart = DateTime.SpecifyKind(today, DateTimeKind.Unspecified)
                        vstop = vstart
                        dtivadd()
                    Case "ieri", "acum 1 zi", "acum o zi", "yesterday"
                        vstart = DateTime.SpecifyKind(today.AddDays(-1), DateTimeKind.Unspecified)
                        vstop = vstart
                        dtivadd()
                    Case "maine", "mâine", "tomorrow", "peste 1 zi", "peste o zi"
                        vstart = DateTime.SpecifyKind(today.AddDays(1), DateTimeKind.Unspecified)
                        vstop = vstart
                        dtivadd()
                    Case "săptămâna aceasta", "săptămâna asta", "saptamana aceasta", "saptamana asta"
                        ' (DayOfWeek + 6) Mod 7 is the number of days since Monday: Sunday (0)
                        ' gives 6 and Monday (1) gives 0. On a Wednesday (3) it gives 2, so ldol
                        ' is the Monday two days earlier and vstop is the following Sunday.
                        Dim ldol As DateTime = today.AddDays(0 - ((CInt(today.DayOfWeek) + 6) Mod 7))
                        vstart = DateTime.SpecifyKind(ldol, DateTimeKind.Unspecified)
                        vstop = vstart.AddDays(6)
                        dtivadd()
                    Case "saptamana trecuta", "săptămâna trecută"
                        ' The same Monday calculation shifted back 7 days gives the Monday of the
                        ' previous week; the interval again spans Monday to Sunday.
                        Dim ldlsw As DateTime = today.AddDays(0 - ((CInt(today.DayOfWeek) + 6) Mod 7) - 7)
                        vstart = DateTime.SpecifyKind(ldlsw, DateTimeKind.Unspecified)
                        vstop = vstart.AddDays(6)
                        dtivadd()
                    Case "săptămâna viitoare", "saptamana viitoare"
                        Dim ldlsw As DateTime = today.AddDays(0 - ((CInt(today.DayOfWeek) + 6) Mod 7) + 7)
                        vstart = DateTime.SpecifyKind(ldlsw, DateTimeKind.Unspecified)
                        vstop = vstart.AddDays(6)
                        dtivadd()
                    Case "luna aceasta", "luna asta"
                        ' Subtracting Day - 1 days gives the first of the month, e.g. 15 March
                        ' becomes 1 March; adding one month and subtracting one day yields 31
                        ' March as vstop.
                        Dim ldlsw As DateTime = today.AddDays(0 - today.Day + 1)
                        vstart = DateTime.SpecifyKind(ldlsw, DateTimeKind.Unspecified)
                        vstop = DateTime.SpecifyKind(vstart.AddMonths(1).AddDays(-1), DateTimeKind.Unspecified)
                        dtivadd()
                    Case "luna trecută", "luna trecuta"
                        Dim dtart As DateTime
                        dtart = today.AddDays(0 - today.Day + 1)
                        ' The month shift starts from the first of the month, so AddMonths never
                        ' has to clamp a day: from 1 March it gives 1 February, and vstop becomes
                        ' the 28th or 29th.
                        vstart = DateTime.SpecifyKind(dtart.AddMonths(-1), DateTimeKind.Unspecified)
                        vstop = DateTime.SpecifyKind(vstart.AddMonths(1).AddDays(-1), DateTimeKind.Unspecified)
                        dtivadd()
                    Case "luna viitoare"
                        Dim dtart As DateTime
                        dtart = today.AddDays(0 - today.Day + 1)
                        vstart = DateTime.SpecifyKind(dtart.AddMonths(1), DateTimeKind.Unspecified)
                        vstop = DateTime.SpecifyKind(vstart.AddMonths(1).AddDays(-1), DateTimeKind.Unspecified)
                        dtivadd()
                    Case Else
                        ' Only the numeric forms reach Case Else, because "acum 1 zi", "acum o
                        ' zi", "peste 1 zi" and "peste o zi" are caught by earlier cases. The
                        ' number has one or two digits, so Integer.Parse gets at most 99.
                        If m.Groups(1).Value.ToLower.StartsWith("ultimele") Then
                            Dim ml As Match = New Regex("(\d{1,2})", _
                                          RegexOptions.IgnoreCase).Match(m.Groups(1).Value)
                            vstart = DateTime.SpecifyKind(today, DateTimeKind.Unspecified)
                            ' vstart is today and vstop lies N days earlier: "ultimele 7 zile" on
                            ' the 10th gives vstop on the 3rd.
                            vstop = DateTime.SpecifyKind(today.AddDays(0 - Integer.Parse(ml.Groups(1).Value.ToLower)), DateTimeKind.Unspecified)
                            dtivadd()
                        End If
                        If m.Groups(1).Value.ToLower.StartsWith("următoarele") _
                            Or m.Groups(1).Value.ToLower.StartsWith("urmatoarele") Then
                            Dim ml As Match = New Regex("(\d{1,2})", _
                                          RegexOptions.IgnoreCase).Match(m.Groups(1).Value)
                            vstart = DateTime.SpecifyKind(today, DateTimeKind.Unspecified)
                            ' "următoarele 3 zile" on the 10th gives vstart on the 10th and vstop
                            ' on the 13th.
                            vstop = DateTime.SpecifyKind(today.AddDays(Integer.Parse(ml.Groups(1).Value.ToLower)), DateTimeKind.Unspecified)
                            dtivadd()
                        End If
                        If m.Groups(1).Value.ToLower.StartsWith("acum") Then
                            Dim ml As Match = New Regex("(\d{1,2})", _
                                          RegexOptions.IgnoreCase).Match(m.Groups(1).Value)
                            ' "acum N zile" names one day, N days back, so vstart and vstop are
                            ' equal.
                            vstart = DateTime.SpecifyKind(today.AddDays(0 - Integer.Parse(ml.Groups(1).Value.ToLower)), DateTimeKind.Unspecified)
                            vstop = vstart
                            dtivadd()
                        End If
                        If m.Groups(1).Value.ToLower.StartsWith("peste") Then
                            Dim ml As Match = New Regex("(\d{1,2})", _
                                          RegexOptions.IgnoreCase).Match(m.Groups(1).Value)
                            vstart = DateTime.SpecifyKind(today.AddDays(Integer.Parse(ml.Groups(1).Value.ToLower)), DateTimeKind.Unspecified)
                            vstop = vstart
                            dtivadd()
                        End If
                End Select
                ' Replace removes every occurrence of the matched text from qq. NextMatch keeps
                ' walking the string the regex was originally run on, so later matches in this
                ' loop are still visited.
                qq = qq.Replace(m.Groups(0).Value, "")

                ' Find highlights only the first occurrence of this text in the box.
                If tb.Find(m.Groups(0).Value) <> -1 Then
                    tb.SelectionColor = Color.DarkRed
                    tb.SelectionBackColor = Color.White
                End If
                m = m.NextMatch()
            End While

            'y-m-d h:min:s - y-m-d h:min:s
            m = New Regex("(20\d{2}\-\d{2}\-\d{2} \d{2}:\d{2}:\d{2})\s*\-\s*(20\d{2}\-\d{2}\-\d{2} \d{2}:\d{2}:\d{2})").Match(qq)
            ' Years are limited to 2000–2099 by the 20\d{2} prefix; the \s*\-\s* separator allows
            ' spaces around the dash.
            While m.Success
                ' ParseExact throws on text that matches the digit pattern but is not a real date,
                ' such as 2023-02-30. The empty Catch then skips that interval and its highlight.
                Try
                    vstart = Date.ParseExact(m.Groups(1).Value, "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                    vstop = Date.ParseExact(m.Groups(2).Value, "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                    dtivadd()
                    If tb.Find(m.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkRed
                        tb.SelectionBackColor = Color.White
                    End If
                Catch ex As Exception

                End Try

                ' This removal sits outside the Try, so even an unparseable range is taken out of
                ' qq before the later patterns run.
                qq = qq.Replace(m.Groups(0).Value, "")
                m = m.NextMatch()
            End While
            'y-m-d - y-m-d
            m = New Regex("(20\d{2}\-\d{2}\-\d{2})\s*\-\s*(20\d{2}\-\d{2}\-\d{2})").Match(qq)
            ' This scan runs after the date-time ranges are removed, so it cannot pick up the date
            ' halves of those ranges.
            While m.Success
                Try
                    vstart = Date.ParseExact(m.Groups(1).Value, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                    vstop = Date.ParseExact(m.Groups(2).Value, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                    dtivadd()
                    If tb.Find(m.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkRed
                        tb.SelectionBackColor = Color.White
                    End If
                Catch ex As Exception

                End Try

                qq = qq.Replace(m.Groups(0).Value, "")
                m = m.NextMatch()
            End While
            'd.m.y - d.m.y
            m = New Regex("(\d{2}\.\d{2}\.20\d{2})\s*\-\s*(\d{2}\.\d{2}\.20\d{2})").Match(qq)
            ' Day-first dotted ranges, e.g. 01.03.2024 - 31.03.2024, parsed with the invariant
            ' culture, so the result does not depend on the machine's regional settings.
            While m.Success
                Try
                    vstart = Date.ParseExact(m.Groups(1).Value, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    vstop = Date.ParseExact(m.Groups(2).Value, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    dtivadd()
                    If tb.Find(m.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkRed
                        tb.SelectionBackColor = Color.White
                    End If
                Catch ex As Exception

                End Try

                qq = qq.Replace(m.Groups(0).Value, "")
                m = m.NextMatch()
            End While
            'y-m-d
            m = New Regex("(20\d{2}\-\d{2}\-\d{2})").Match(qq)
            ' This runs only after both kinds of ISO range are removed, so each remaining ISO date
            ' becomes a one-day interval with vstart equal to vstop.
            While m.Success
                Try
                    vstart = Date.ParseExact(m.Groups(1).Value, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                    vstop = vstart
                    dtivadd()
                    If tb.Find(m.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkRed
                        tb.SelectionBackColor = Color.White
                    End If
                Catch ex As Exception

                End Try
                qq = qq.Replace(m.Groups(0).Value, "")
                m = m.NextMatch()
            End While
            'd.m.y
            m = New Regex("(\d{2}\.\d{2}\.20\d{2})").Match(qq)
            ' The dotted single-date scan comes last, after dotted ranges are removed from qq.
            While m.Success
                Try
                    vstart = Date.ParseExact(m.Groups(1).Value, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    vstop = vstart
                    dtivadd()
                    If tb.Find(m.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkRed
                        tb.SelectionBackColor = Color.White
                    End If
                Catch ex As Exception

                End Try
                qq = qq.Replace(m.Groups(0).Value, "")
                m = m.NextMatch()
            End While

            ' The check uses f after the column lookup above, so this block runs whenever a column
            ' was passed in or chosen from ttb.
            If f <> "" Then
                'fallback
                Dim textLength As Integer = tb.TextLength
                Dim index As Integer = 0
                ' With no space in the text, posx is -1 and the loop never runs.
                Dim posx As Integer = tb.Text.LastIndexOf(" ")

                While index <= posx
                    ' Find selects the next space at or after index, and its back colour is reset
                    ' to white.
                    If tb.Find(" ", index, textLength,
                             RichTextBoxFinds.None) <> -1 Then

                        tb.SelectionBackColor = Color.White
                    End If
                    ' Moving index just past the space just found ensures the loop advances and
                    ' ends once index passes the last space.
                    index = tb.Text.IndexOf(" ", index) + 1
                End While

            End If

        End Sub

    End Class

End Class
