Imports DeleteStaleEmails.DeleteStaleEmailsShared

''' <summary>The rules, the rules file and the deleting that the jobs rest on.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Binds a new RDO session to the MAPI object of the test's Outlook namespace, so the manager
    ''' works on the same mailbox the test filled. It then runs every saved rule once, and the tests
    ''' compare the result with the number of mails they expect deleted.
    ''' </summary>
    Private Shared Function Run(w As World) As Integer
        Dim session As Redemption.RDOSession = CreateObject("SSOutlook.SSRDOSession")
        session.MAPIOBJECT = w.OlApp.GetNamespace("MAPI").MAPIOBJECT
        Return New CDeleteStaleEmailsManager(w.OlApp) With {.RDOSession = session}.ProcessDirectives()
    End Function

    ''' <summary>A stale mail from Bob in the Inbox, a rule for it, and one setting.</summary>
    Private Shared Sub OneStaleMail(w As World, key As String, value As String)
        ' Nine days old against the rule's seven days, so the mail is past its cutoff.
        w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "stale", TimeSpan.FromDays(9))
        World.SaveRules(w.Rule("r", w.Inbox, "Bob Carter", "", 7, "Days"))
        ' Written under the same app title and section that World.Setting reads and that the World
        ' constructor clears.
        SaveSetting(World.AppTitle, "DeleteStaleEmails", key, value)
    End Sub

    <Fact>
    Public Sub RulesFileRoundTripsAndRemoveRenumbers()
        Using w As New World
            ' The name and sender hold &, < and >, so the round trip also shows they survive the
            ' XML rules file; the other values differ from the defaults Rule gives.
            Dim first As CStaleEmailRule = w.Rule("Tom & Jerry <news>", w.Old, "Tom & Jerry", "tj@example.com", 90, "Minutes", w.Bob.EntryID)
            first.SenderEmailAddressType = "EX"
            first.Enabled = True
            ' SaveRules numbers the three rules 1, 2 and 3 in argument order.
            World.SaveRules(first, w.Rule("Two", w.Inbox, "B", "", 1, "Days"), w.Rule("Three", w.Inbox, "C", "", 1, "Days"))
            Dim rules As CStaleEmailRules = World.LoadRules()
            Dim r As CStaleEmailRule = rules.Find(1)
            Assert.Equal({"Tom & Jerry <news>", "Tom & Jerry", "tj@example.com", "EX", w.Bob.EntryID, w.Old.EntryID, w.Old.StoreID, "Minutes"},
                         {r.Name, r.SenderName, r.SenderAddress, r.SenderEmailAddressType, r.SenderEntryId, r.FolderEntryId, r.FolderStoreId, r.ExecutionAgeUnits})
            Assert.Equal(90, r.ExecutionAge)
            Assert.True(r.Enabled)
            Assert.Equal(r.FolderName(), r.FolderPath)
            ' Find looks rules up by number: after rule 1 is removed the rest move down, so Two
            ' becomes 1, Three becomes 2 and nothing is left at 3.
            rules.Remove(1)
            Assert.Equal({"Two", "Three"}, {rules.Find(1).Name, rules.Find(2).Name})
            Assert.Null(rules.Find(3))
        End Using
    End Sub

    <Fact>
    Public Sub LoadAnswersFalseWithoutAReadableFile()
        Using w As New World
            ' The World constructor deleted the rules file, so this load has nothing to read.
            Assert.False(New CStaleEmailRules().LoadFromXML())
            ' An unclosed element makes the file unreadable XML, which must also give False rather
            ' than an error.
            IO.File.WriteAllText(World.File("DeleteStaleEmailRules.xml"), "<StaleEmailRules><Rule>")
            Assert.False(New CStaleEmailRules().LoadFromXML())
        End Using
    End Sub

    <Fact>
    Public Sub CutoffFollowsMinutesHoursAndDays()
        Using w As New World
            ' Each sender gets one mail inside its rule's cutoff and one past it: 20 and 40
            ' minutes against 30, 2 and 4 hours against 3, and 2 and 4 days against 3. Because age
            ' / 10 is a Double, the hours and days are exact.
            For Each age As Integer In {20, 40}
                w.Mail(w.Inbox, "Minnie", "", "m" & age, TimeSpan.FromMinutes(age))
                w.Mail(w.Inbox, "Harry", "", "h" & age, TimeSpan.FromHours(age / 10))
                w.Mail(w.Inbox, "Daisy", "", "d" & age, TimeSpan.FromDays(age / 10))
            Next
            World.SaveRules(w.Rule("m", w.Inbox, "Minnie", "", 30, "Minutes"), w.Rule("h", w.Inbox, "Harry", "", 3, "Hours"), w.Rule("d", w.Inbox, "Daisy", "", 3, "Days"))
            ' Only the three 40 mails are deleted, and the three 20 mails remain in the order they
            ' were added.
            Assert.Equal(3, Run(w))
            Assert.Equal("m20,h20,d20", World.Subjects(w.Inbox))
        End Using
    End Sub

    <Fact>
    Public Sub SenderNameAddressOrEntryIdEachMatch()
        Using w As New World
            w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "by name", TimeSpan.FromDays(9))
            w.Mail(w.Inbox, "Cy", "cy@example.com", "by address", TimeSpan.FromDays(9))
            w.Mailbox.AddMail(w.Inbox, "A. Lee", w.Ann.Address, "EX", "by entry id", Now.AddDays(-9))
            w.Mail(w.Inbox, "Dee", "dee@example.com", "none", TimeSpan.FromDays(9))
            w.Mail(w.Old, "Bob Carter", "bob@example.com", "other folder", TimeSpan.FromDays(9))
            World.SaveRules(w.Rule("r", w.Inbox, "Bob", "cy@example", 7, "Days", w.Ann.EntryID))
            Assert.Equal(3, Run(w))
            Assert.Equal("none", World.Subjects(w.Inbox))
            Assert.Equal("other folder", World.Subjects(w.Old))
        End Using
    End Sub

    <Fact>
    Public Sub AFolderWhoseEntryIdIsGoneIsFoundByItsPath()
        Using w As New World
            w.Mail(w.Old, "Bob Carter", "bob@example.com", "stale", TimeSpan.FromDays(9))
            Dim moved As CStaleEmailRule = w.Rule("r", w.Old, "Bob Carter", "", 7, "Days")
            ' The stored entry id names no folder, so the rule can reach Old only through its
            ' saved folder path.
            moved.FolderEntryId = "F-gone"
            World.SaveRules(moved)
            Assert.Equal(1, Run(w))
            Assert.Empty(w.Old.Messages())
        End Using
    End Sub

    <Fact>
    Public Sub ReportWantedOffWritesNoReport()
        Using w As New World
            OneStaleMail(w, "ReportWanted", "False")
            Assert.Equal(1, Run(w))
            ' The constructor deleted any earlier report, so the missing file comes from this run
            ' even though the mail was deleted.
            Assert.False(IO.File.Exists(World.File("Deleted Emails Report.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub RuleExistsForNeedsTheFolderAndASender()
        Using w As New World
            ' The mail is brand new, so a match here does not depend on age; its name differs from
            ' the rule's, and its address differs only in case.
            Dim bob As Microsoft.Office.Interop.Outlook.MailItem = w.Mail(w.Inbox, "Robert", "BOB@example.com", "s", TimeSpan.Zero)
            World.SaveRules(w.Rule("r", w.Inbox, "Someone", "bob@example.com", 7, "Days"))
            ' Here the session is bound to the mailbox object itself instead of through the
            ' Outlook namespace.
            Dim manager As New CDeleteStaleEmailsManager(w.OlApp) With {.RDOSession = CreateObject("SSOutlook.SSRDOSession")}
            manager.RDOSession.MAPIOBJECT = w.Mailbox
            Assert.Equal("r", manager.RuleExistsFor(bob, w.Inbox).Name)
            ' The same mail asked about in another folder finds no rule, and a sender unlike both
            ' the rule's name and address finds none either.
            Assert.Null(manager.RuleExistsFor(bob, w.Old))
            Assert.Null(manager.RuleExistsFor(w.Mail(w.Inbox, "Cy", "cy@example.com", "s", TimeSpan.Zero), w.Inbox))
        End Using
    End Sub

    <Fact>
    Public Sub TimerRunIsSkippedWhileRulesAreProcessing()
        Using w As New World
            ' Stores the flag as if another run were already processing the rules.
            OneStaleMail(w, "ProcessingDirectives", "True")
            Dim work As New DeleteStaleEmails.frmDoWork With {.olApp = w.OlApp, .RDOSession = CreateObject("SSOutlook.SSRDOSession")}
            work.RDOSession.MAPIOBJECT = w.Mailbox
            ' DoWork must leave the stale mail alone and leave the flag as it was.
            work.DoWork()
            Assert.Equal("stale", World.Subjects(w.Inbox))
            Assert.Equal("True", World.Setting("ProcessingDirectives"))
        End Using
    End Sub

End Class
