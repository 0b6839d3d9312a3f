Imports ElnetoEngine
Imports ElnetoInterfaceEngine
Imports DeleteStaleEmails.DeleteStaleEmailsShared
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>The module's jobs, through IModuleAPI as the engine calls it.</summary>
Public Class ModuleTests

    ''' <summary>
    ''' Each call looks up the rule dialog that is open now, so after cmdOK closes one dialog, the
    ''' next call finds the next dialog the module opens.
    ''' </summary>
    Private Shared Function EditDialog() As Form
        Return OpenForm(Of DeleteStaleEmails.frmEditStaleEmailRule)()
    End Function

    <Fact>
    Public Sub RegisterAnswersAndKeepsTheFirstEngine()
        Using w As New World
            ' The module is created by ProgID through CreateObject and used only through
            ' IModuleAPI, the way the engine reaches it.
            Dim m As IModuleAPI = CType(CreateObject("DeleteStaleEmails.CDeleteStaleEmails"), IModuleAPI)
            ' UserName is saved before startup so that m.User reads it back as "Jo".
            SaveSetting(World.AppTitle, "DeleteStaleEmails", "UserName", "Jo")
            ' Both startups return 0. The second is given a new engine, but the single button
            ' found later on w.Engine shows that the module kept the first engine.
            Assert.Equal(0, m.YSStartup(w.Engine))
            Assert.Equal(0, m.YSStartup(New CEngine(w.OlApp)))
            ' Startup writes the module's Key, "52", to the AddInId setting.
            Assert.Equal("52", World.Setting("AddInId"))
            Assert.Equal({"52", "DeleteStaleEmails", "Delete Stale Emails", "Jo", "1.0.0.0"}, {m.Key, m.RegistryName, m.FriendlyName, m.User, m.Version})
            ' YSSendMessage answers "No Error" whatever text it is given.
            Assert.Equal("No Error", m.YSSendMessage("anything"))
            w.Module = m
            m.YSExplorerOpen(w.OlApp.ActiveExplorer())
            Assert.Single(w.Engine.Buttons)
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerOpenSetsDefaultsCopiesTheMasterAndStartsTheTimer()
        Using w As New World
            ' ProcessingDirectives is set to "True" beforehand, so the "False" found after start
            ' shows that explorer open resets it.
            SaveSetting(World.AppTitle, "DeleteStaleEmails", "ProcessingDirectives", "True")
            w.Start()
            Assert.Equal({"30", "True", "False"}, {World.Setting("TimerGranularity"), World.Setting("TimerEnabled"), World.Setting("ProcessingDirectives")})
            ' After start, the rule file in use holds no rules.
            Assert.Equal(0, World.LoadRules().Count)
            Dim button As CEngineButton = w.Engine.ButtonsOf(w.OlApp.ActiveExplorer()).Single()
            Assert.Equal("Create Stale Email Rule", button.Caption)
            Dim timer As ElnetoTimers.COutlookTimer = Member(w.Module, "m_timer")
            ' The timer interval is the granularity in minutes times MILLISECONDSperMINUTE, so the
            ' default of 30 gives 30 of those minutes.
            Assert.Equal(30 * ElnetoTimers.MILLISECONDSperMINUTE, timer.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub FirstRunPointsTheMastersInboxRulesAtTheInbox_ALaterRunLeavesTheFileAlone()
        ' The master rule file sits beside the test assembly. The test overwrites it, and the
        ' Finally block writes the shipped text back so that other tests see the original.
        Dim master As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "DeleteStaleEmailRules.xml")
        Dim shipped As String = IO.File.ReadAllText(master)
        Try
            Using w As New World
                Dim inboxRule As CStaleEmailRule = w.Rule("Newsletters", w.Old, "News", "", 3, "Days")
                ' A FolderPath of just "Inbox" marks the rule that first run must point at the
                ' real inbox.
                inboxRule.FolderPath = "Inbox"
                World.SaveRules(inboxRule, w.Rule("Other", w.Old, "Bob", "", 3, "Days"))
                ' The two saved rules become the master, and the data-folder copy is deleted, so
                ' Start finds no rule file and copies the master.
                IO.File.Copy(World.File("DeleteStaleEmailRules.xml"), master, True)
                IO.File.Delete(World.File("DeleteStaleEmailRules.xml"))
                w.Start()
                Dim rules As CStaleEmailRules = World.LoadRules()
                ' The "Inbox" rule now carries the inbox's EntryID and StoreID. The other rule
                ' keeps the Old folder's EntryID.
                Assert.Equal({w.Inbox.EntryID, w.Inbox.StoreID}, {rules(1).FolderEntryId, rules(1).FolderStoreId})
                Assert.Equal(w.Old.EntryID, rules(2).FolderEntryId)
                ' The copy is deleted and an explorer opened again. When no file reappears, it
                ' shows the master is copied only on the first run.
                IO.File.Delete(World.File("DeleteStaleEmailRules.xml"))
                w.Module.YSExplorerOpen(w.OlApp.ActiveExplorer())
                Assert.False(IO.File.Exists(World.File("DeleteStaleEmailRules.xml")))
            End Using
        Finally
            IO.File.WriteAllText(master, shipped)
        End Try
    End Sub

    <Fact>
    Public Sub InspectorOpenAddsTheButtonToTheMessageWindow()
        Using w As New World
            w.Start()
            Dim inspector As New Outlook.Inspector
            w.Module.YSInspectorOpen(inspector)
            ' Ids 1 and 2 are the two buttons: one added when the explorer opened during Start and
            ' one added for the inspector.
            Assert.Equal({1, 2}, w.Engine.Buttons.Select(Function(b) b.Id).OrderBy(Function(i) i).ToArray())
            Assert.Equal("Create Stale Email Rule", w.Engine.ButtonsOf(inspector).Single().Caption)
        End Using
    End Sub

    <Fact>
    Public Sub InspectorButtonMakesARuleForTheSenderThenEditsIt()
        Using w As New World
            w.Start()
            ' The inspector shows a mail from a known sender, received one day ago.
            Dim inspector As New Outlook.Inspector With {.CurrentItem = w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "hi", TimeSpan.FromDays(1))}
            w.OlApp.ActiveInspector = inspector
            w.Module.YSInspectorOpen(inspector)
            w.Engine.ButtonsOf(inspector).Single().Click()
            ' A new rule opens with an age of 7.
            Assert.Equal("7", Find(Of TextBox)(EditDialog(), "txtExecutionAge").Text)
            Click(EditDialog(), "cmdOK")
            ' The saved rule is number 1. Its sender is taken from the mail as SMTP with the known
            ' entry ID, and its folder is the mail's folder, the inbox.
            Dim rule As CStaleEmailRule = World.LoadRules().Find(1)
            Assert.Equal({"Bob Carter", "bob@example.com", "SMTP", w.Bob.EntryID, w.Inbox.EntryID, w.Inbox.StoreID, "Days"},
                         {rule.SenderName, rule.SenderAddress, rule.SenderEmailAddressType, rule.SenderEntryId, rule.FolderEntryId, rule.FolderStoreId, rule.ExecutionAgeUnits})
            Assert.Equal(7, rule.ExecutionAge)
            ' RefreshRulesWanted becomes "True" after a save; the page tests show an open page
            ' reloading on that flag.
            Assert.Equal("True", World.Setting("RefreshRulesWanted"))

            ' A second click for the same sender opens the existing rule instead of adding one, so
            ' the count stays 1 and the age becomes 3.
            w.Engine.ButtonsOf(inspector).Single().Click()
            Find(Of TextBox)(EditDialog(), "txtExecutionAge").Text = "3"
            Click(EditDialog(), "cmdOK")
            Assert.Equal(1, World.LoadRules().Count)
            Assert.Equal(3, World.LoadRules()(1).ExecutionAge)
        End Using
    End Sub

    <Fact>
    Public Sub InspectorDialogCancelSavesNothing()
        Using w As New World
            w.Start()
            w.OlApp.ActiveInspector = New Outlook.Inspector With {.CurrentItem = w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "hi", TimeSpan.Zero)}
            ' The action for button id 1 is called directly, with the active inspector holding a
            ' mail, and it opens the dialog.
            w.Module.YSButtonAction(1, False)
            Click(EditDialog(), "cmdCancel")
            Assert.Equal(0, World.LoadRules().Count)
            ' After Cancel the flag is still empty, not "False", so nothing was written.
            Assert.Equal("", World.Setting("RefreshRulesWanted"))
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerButtonOpensADialogForEachSelectedMailLastToFirst()
        Using w As New World
            w.Start()
            Dim ann As Outlook.MailItem = w.Mailbox.AddMail(w.Inbox, "Ann Lee", w.Ann.Address, "EX", "a", Now)
            ' The selection is an EX mail, a string that is not a mail item, and an SMTP mail. The
            ' string gets no dialog.
            w.OlApp.ActiveExplorer().Selection = New Outlook.Selection(ann, "not a mail item", w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "b", TimeSpan.Zero))
            Dim shown As New List(Of String)
            Answering(Sub(f)
                          shown.Add(Find(Of TextBox)(f, "txtRuleName").Text)
                          Click(f, "cmdOK")
                      End Sub, Sub() w.Engine.ButtonsOf(w.OlApp.ActiveExplorer()).Single().Click())
            ' Dialogs open from the last selected item to the first, so rule 1 is the last mail's
            ' sender and rule 2 is the first's.
            Assert.Equal({"Bob Carter", "Ann Lee"}, shown)
            Dim rules As CStaleEmailRules = World.LoadRules()
            Assert.Equal({"Bob Carter", "Ann Lee"}, {rules.Find(1).Name, rules.Find(2).Name})
            ' The EX address type is carried over from the mail into the rule.
            Assert.Equal("EX", rules.Find(2).SenderEmailAddressType)
        End Using
    End Sub

    <Fact>
    Public Sub TimerTickDeletesStaleMailAndReportsIt()
        Using w As New World
            ' Only the first mail is both from the rule's sender and older than 7 days. The second
            ' is too new, and the third is from another sender.
            w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "stale", TimeSpan.FromDays(10))
            w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "fresh", TimeSpan.FromDays(1))
            w.Mail(w.Inbox, "Cy Dee", "cy@example.com", "other", TimeSpan.FromDays(10))
            w.Start()
            ' The rule is saved after Start, and the tick still applies it, so the rules are read
            ' when the tick runs.
            World.SaveRules(w.Rule("Bob's", w.Inbox, "Bob Carter", "", 7, "Days"))
            Dim timer As ElnetoTimers.COutlookTimer = Member(w.Module, "m_timer")
            ' The interval is cut to 10 so the tick fires while the test pumps messages.
            timer.Interval = 10
            PumpUntil(Function() World.Subjects(w.Inbox) = "fresh,other")
            w.Module.YSShutdown()
            w.Module = Nothing
            Dim report As String = IO.File.ReadAllText(World.File("Deleted Emails Report.txt"))
            ' The report may begin with a U+FEFF byte-order mark, so it is trimmed before the
            ' StartsWith check.
            Assert.StartsWith("Starting to process 1 rules at", report.TrimStart(ChrW(&HFEFF)))
            Assert.Contains("Rule Bob's found 1 stale emails in folder \\Mailbox\Inbox", report)
            ' Each deleted mail is reported as the sender name, the address in brackets, a tab,
            ' then the subject.
            Assert.Contains("From: Bob Carter [bob@example.com] " & vbTab & "Subject: stale", report)
            Assert.Contains("1 were deleted.", report)
            ' The same tick also processes directives and writes that to the log.
            Assert.Contains("ProcessDirectives", IO.File.ReadAllText(World.File("DeleteStaleEmails.log")))
        End Using
    End Sub

    <Fact>
    Public Sub ShutdownLogsStopsTheTimerAndLetsGo()
        Using w As New World
            w.Start()
            Assert.Equal(0, w.Module.YSShutdown())
            ' Shutdown sets both the timer and the engine fields to Nothing, and its last log line
            ' is the stopping message.
            Assert.Null(Member(w.Module, "m_timer"))
            Assert.Null(Member(w.Module, "m_engine"))
            Assert.EndsWith("DeleteStaleEmails is stopping" & vbCrLf, IO.File.ReadAllText(World.File("DeleteStaleEmails.log")))
            w.Module = Nothing
        End Using
    End Sub

End Class
