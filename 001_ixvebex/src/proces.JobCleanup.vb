' Sweeps four MongoDB collections ("de", "fa", "tr", "sp") for records stuck in a working state
' past their time_stop deadline, moving each to a failure state with a Romanian message and a
' fresh deadline 30 days out. For "de" it also reprocesses state-30 records through bg_getindex
' and writes them back, optionally purges long-failed records through decl_sterge, and stamps the
' "up" entry for "de". One cutoff taken at the start is shared by every filter, so all steps judge
' expiry against the same instant.
Imports MongoDB.Bson
Imports MongoDB.Bson.IO
Imports MongoDB.Bson.Serialization
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Partial Public Class proces

    ''' <summary>
    ''' Maps expired working states to failure codes: 0→10, 1→11, 2→12, 3→13, 4→31, 5→32. "de" uses
    ''' all six rules, "fa" and "tr" have no rule for state 1, and "sp" only handles 0, 3 and 5;
    ''' records in any other state are left alone.
    ''' </summary>
    Private Sub bgt_diverse()
        ' Reports 0 percent with a two-element object array as the user state, so whatever
        ' receives progress gets a number and the label "Diverse".
        bgt.ReportProgress(0, New Object() {0, "Diverse"})

        ' Captured once, so each filter below compares against the same moment even if the run
        ' takes a while.
        Dim ara As Date = Date.Now.ToUniversalTime

        Dim db_de As IMongoCollection(Of ixvebex.proces.oDe) = db.GetCollection(Of ixvebex.proces.oDe)("de")

        ' Each rule resets time_start to DateTime.MinValue and pushes time_stop 30 days ahead.
        ' Example: a state-0 record whose time_stop was yesterday becomes state 10 with a deadline
        ' a month away, so it no longer matches any "time_stop ≤ cutoff" filter later in this same
        ' run.
        db_de.UpdateMany(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 0),
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oDe).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 10) _
            .Set("stare_text", "Analiza a eșuat")
        )

        ' State 1 expired → 11; this rule exists only for "de".
        db_de.UpdateMany(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 1),
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oDe).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 11) _
            .Set("stare_text", "Semnarea a eșuat")
        )

        ' State 2 expired → 12.
        db_de.UpdateMany(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 2),
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oDe).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 12) _
            .Set("stare_text", "Verificarea a eșuat")
        )

        ' State 3 expired → 13.
        db_de.UpdateMany(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 3),
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oDe).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 13) _
            .Set("stare_text", "Transmiterea a eșuat")
        )

        ' State 4 expired → 31, not 14; the delete filter below lists 31 among the failure codes.
        db_de.UpdateMany(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 4),
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oDe).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 31) _
            .Set("stare_text", "Obținerea stării a eșuat")
        )

        ' State 5 expired → 32 with the message used for "de"; "fa", "tr" and "sp" set different
        ' text for the same code.
        db_de.UpdateMany(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 5),
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oDe).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 32) _
            .Set("stare_text", "Obținerea recipisei a eșuat")
        )

        ' Selects state-30 records whose time_start is at or before the cutoff, which includes any
        ' whose time_start holds DateTime.MinValue.
        Dim ldec As List(Of ixvebex.proces.oDe) = db_de.Find(
            Builders(Of ixvebex.proces.oDe).Filter.And(
                Builders(Of ixvebex.proces.oDe).Filter.Lte("time_start", ara),
                Builders(Of ixvebex.proces.oDe).Filter.Eq("stare_tip", 30)
            )
        ).ToList

        ' Records are handled one at a time; an exception in bg_getindex or ReplaceOne stops the
        ' loop and skips every step after it.
        For Each d In ldec
            ' Called with an empty string as the second argument; whatever it changes on d is what
            ' the next call stores.
            bg_getindex(d, "")
            ' Replaces the whole stored document by _id with d as it now stands, so fields on d,
            ' changed or not, overwrite what is in the database.
            db_de.ReplaceOne(
                Builders(Of ixvebex.proces.oDe).Filter.Eq("_id", d._id), d
            )
        Next

        ' Deletion runs only when mySet.delderr is true; otherwise failed records stay
        ' indefinitely.
        If mySet.delderr Then
            Dim bucket As New GridFSBucket(db)

            ' Picks records in any of the six failure codes whose time_stop is at or before the
            ' cutoff. Because failing sets time_stop 30 days ahead, a record failed in this run is
            ' not picked now; it becomes eligible on a run about 30 days later.
            Dim ldec1 As List(Of ixvebex.proces.oDe) = db_de.Find(
                Builders(Of ixvebex.proces.oDe).Filter.And(
                    Builders(Of ixvebex.proces.oDe).Filter.Lte("time_stop", ara),
                    Builders(Of ixvebex.proces.oDe).Filter.In(
                        "stare_tip", {10, 11, 12, 13, 31, 32}
                    )
                )
            ).ToList
            For Each d In ldec1
                ' Each matched record is handed to decl_sterge one by one, in the order Find
                ' returned them.
                decl_sterge(d)
            Next

        End If

        ' Sets "data" on the "up" document with _id "de" to the current local time; UpdateOne does
        ' not insert by default, so nothing is written if that document is absent.
        db.GetCollection(Of ixvebex.proces.oUp)("up").UpdateOne(
            Builders(Of ixvebex.proces.oUp).Filter.Eq("_id", "de"),
            Builders(Of ixvebex.proces.oUp).Update.Set("data", Date.Now)
        )

        ' Same expiry sweep for "fa", with no state-1 rule and its own state-5 message.
        Dim db_fa As IMongoCollection(Of ixvebex.proces.oFa) = db.GetCollection(Of ixvebex.proces.oFa)("fa")

        ' State 0 expired → 10.
        db_fa.UpdateMany(
            Builders(Of ixvebex.proces.oFa).Filter.And(
                Builders(Of ixvebex.proces.oFa).Filter.Eq("stare_tip", 0),
                Builders(Of ixvebex.proces.oFa).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oFa).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 10) _
            .Set("stare_text", "Analiza a eșuat")
        )

        ' State 2 expired → 12.
        db_fa.UpdateMany(
            Builders(Of ixvebex.proces.oFa).Filter.And(
                Builders(Of ixvebex.proces.oFa).Filter.Eq("stare_tip", 2),
                Builders(Of ixvebex.proces.oFa).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oFa).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 12) _
            .Set("stare_text", "Verificarea a eșuat")
        )

        ' State 3 expired → 13.
        db_fa.UpdateMany(
            Builders(Of ixvebex.proces.oFa).Filter.And(
                Builders(Of ixvebex.proces.oFa).Filter.Eq("stare_tip", 3),
                Builders(Of ixvebex.proces.oFa).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oFa).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 13) _
            .Set("stare_text", "Transmiterea a eșuat")
        )

        ' State 4 expired → 31.
        db_fa.UpdateMany(
            Builders(Of ixvebex.proces.oFa).Filter.And(
                Builders(Of ixvebex.proces.oFa).Filter.Eq("stare_tip", 4),
                Builders(Of ixvebex.proces.oFa).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oFa).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 31) _
            .Set("stare_text", "Obținerea stării a eșuat")
        )

        ' State 5 expired → 32, with the same text as "tr" uses.
        db_fa.UpdateMany(
            Builders(Of ixvebex.proces.oFa).Filter.And(
                Builders(Of ixvebex.proces.oFa).Filter.Eq("stare_tip", 5),
                Builders(Of ixvebex.proces.oFa).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oFa).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 32) _
            .Set("stare_text", "Obținerea răspunsului a eșuat")
        )

        ' "tr" gets exactly the same five rules as "fa", including the state-5 message.
        Dim db_tr As IMongoCollection(Of ixvebex.proces.oTr) = db.GetCollection(Of ixvebex.proces.oTr)("tr")

        ' State 0 expired → 10.
        db_tr.UpdateMany(
            Builders(Of ixvebex.proces.oTr).Filter.And(
                Builders(Of ixvebex.proces.oTr).Filter.Eq("stare_tip", 0),
                Builders(Of ixvebex.proces.oTr).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oTr).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 10) _
            .Set("stare_text", "Analiza a eșuat")
        )

        ' State 2 expired → 12.
        db_tr.UpdateMany(
            Builders(Of ixvebex.proces.oTr).Filter.And(
                Builders(Of ixvebex.proces.oTr).Filter.Eq("stare_tip", 2),
                Builders(Of ixvebex.proces.oTr).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oTr).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 12) _
            .Set("stare_text", "Verificarea a eșuat")
        )

        ' State 3 expired → 13.
        db_tr.UpdateMany(
            Builders(Of ixvebex.proces.oTr).Filter.And(
                Builders(Of ixvebex.proces.oTr).Filter.Eq("stare_tip", 3),
                Builders(Of ixvebex.proces.oTr).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oTr).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 13) _
            .Set("stare_text", "Transmiterea a eșuat")
        )

        ' State 4 expired → 31.
        db_tr.UpdateMany(
            Builders(Of ixvebex.proces.oTr).Filter.And(
                Builders(Of ixvebex.proces.oTr).Filter.Eq("stare_tip", 4),
                Builders(Of ixvebex.proces.oTr).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oTr).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 31) _
            .Set("stare_text", "Obținerea stării a eșuat")
        )

        ' State 5 expired → 32.
        db_tr.UpdateMany(
            Builders(Of ixvebex.proces.oTr).Filter.And(
                Builders(Of ixvebex.proces.oTr).Filter.Eq("stare_tip", 5),
                Builders(Of ixvebex.proces.oTr).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oTr).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 32) _
            .Set("stare_text", "Obținerea răspunsului a eșuat")
        )

        ' "sp" has only three rules; records there in states 1, 2 or 4 are never moved by this
        ' sweep.
        Dim db_sp As IMongoCollection(Of ixvebex.proces.oSp) = db.GetCollection(Of ixvebex.proces.oSp)("sp")

        ' State 0 expired → 10.
        db_sp.UpdateMany(
            Builders(Of ixvebex.proces.oSp).Filter.And(
                Builders(Of ixvebex.proces.oSp).Filter.Eq("stare_tip", 0),
                Builders(Of ixvebex.proces.oSp).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oSp).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 10) _
            .Set("stare_text", "Analiza a eșuat")
        )

        ' State 3 expired → 13.
        db_sp.UpdateMany(
            Builders(Of ixvebex.proces.oSp).Filter.And(
                Builders(Of ixvebex.proces.oSp).Filter.Eq("stare_tip", 3),
                Builders(Of ixvebex.proces.oSp).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oSp).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 13) _
            .Set("stare_text", "Transmiterea a eșuat")
        )

        ' State 5 expired → 32 with a message specific to "sp"; no reprocessing, purge or "up"
        ' stamp follows for "fa", "tr" or "sp".
        db_sp.UpdateMany(
            Builders(Of ixvebex.proces.oSp).Filter.And(
                Builders(Of ixvebex.proces.oSp).Filter.Eq("stare_tip", 5),
                Builders(Of ixvebex.proces.oSp).Filter.Lte("time_stop", ara)
            ),
            Builders(Of ixvebex.proces.oSp).Update _
            .Set("time_start", DateTime.MinValue) _
            .Set("time_stop", Date.Now.AddDays(30)) _
            .Set("stare_tip", 32) _
            .Set("stare_text", "Obținerea mesajului PDF a eșuat")
        )

    End Sub

End Class
