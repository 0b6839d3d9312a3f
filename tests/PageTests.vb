Imports ElnetoInterfaceEngine
Imports C1.Win.C1FlexGrid

''' <summary>The property page's jobs, through IModulePropAPI with a host, as the options dialog shows it.</summary>
Public Class PageTests

    ''' <summary>
    ''' Page builds a TestHost tied to the world's engine and Outlook application and hands it over
    ''' with SetHost. It then places the property page on a shown form, in that order, so the page
    ''' has its host before it loads.
    ''' </summary>
    Private Class Page
        Public ReadOnly Host As New TestHost
        Public ReadOnly Api As IModulePropAPI
        Public ReadOnly View As Control

        Public Sub New(w As World)
            Host.engine = w.Engine
            Host.OutlookApplication = w.OlApp
            ' The object created by ProgID is both the IModulePropAPI and the Control that View
            ' holds; both are the same instance.
            Api = CType(CreateObject("UC1_NET.UC1"), IModulePropAPI)
            Api.SetHost(Host)
            View = CType(Api, Control)
            Dim form As New Form With {.Size = New Size(520, 440)}
            form.Controls.Add(View)
            form.Show()
            ' DoEvents runs pending messages so the page's load work has finished before the tests
            ' read the grid.
            Application.DoEvents()
        End Sub

        Public ReadOnly Property Grid As C1FlexGrid
            Get
                Return Find(Of C1FlexGrid)(View, "grdStaleEmailRules")
            End Get
        End Property

        ''' <summary>
        ''' Enabled returns each named control's Enabled value in the order the names were given, so
        ''' assertions can compare whole arrays.
        ''' </summary>
        Public Function Enabled(ParamArray names() As String) As Boolean()
            Return Array.ConvertAll(names, Function(n) Find(Of Control)(View, n).Enabled)
        End Function
    End Class

    ''' <summary>
    ''' The rule in the inbox is saved first and the EX rule second, so they become rules 1 and 2
    ''' and grid rows 1 and 2. The page is opened after the save so it loads both.
    ''' </summary>
    Private Shared Function SaveTwoRules(w As World) As Page
        Dim ann As DeleteStaleEmails.DeleteStaleEmailsShared.CStaleEmailRule = w.Rule("Ann's", w.Old, "Ann Lee", w.Ann.Address, 2, "Hours")
        ann.SenderEmailAddressType = "EX"
        World.SaveRules(w.Rule("Bob's", w.Inbox, "Bob Carter", "bob@example.com", 7, "Days"), ann)
        Return New Page(w)
    End Function

    <Fact>
    Public Sub OpenShowsTheRulesAndSettingsAndStartsClean()
        Using w As New World
            ' These settings are saved before the page opens, so the page reads them when it
            ' loads.
            For Each s As String() In {({"WidthName", "150"}), ({"TimerEnabled", "False"}), ({"TimerGranularity", "45"}), ({"ReportWanted", "False"})}
                SaveSetting(World.AppTitle, "DeleteStaleEmails", s(0), s(1))
            Next
            Dim p As Page = SaveTwoRules(w)
            ' Grid row 1 holds the name in column 1, the sender address in column 2, the age in
            ' column 3 and the units in column 4.
            Assert.Equal({"Bob's", "bob@example.com", "7", "Days"}, {p.Grid(1, 1), p.Grid(1, 2), p.Grid(1, 3), p.Grid(1, 4)})
            ' Column 0 holds the rule number. For the EX rule, column 2 shows the sender name
            ' rather than the address.
            Assert.Equal({"2", "Ann Lee"}, {p.Grid(2, 0), p.Grid(2, 2)})
            ' The WidthName setting of 150 sizes column 1.
            Assert.Equal(150, p.Grid.Cols(1).Width)
            Assert.False(Find(Of CheckBox)(p.View, "chkTimerEnabled").Checked Or Find(Of CheckBox)(p.View, "chkReportWanted").Checked)
            Assert.Equal("45", Find(Of TextBox)(p.View, "txtTimerGranularity").Text)
            Assert.Equal({True, True, True}, p.Enabled("cmdRunNow", "cmdEmailEdit", "cmdEmailDelete"))
            ' Loading neither marks the page dirty nor reports a status change to the host.
            Assert.False(p.Api.Dirty)
            Assert.Equal(0, p.Host.StatusChanges)
        End Using
    End Sub

    <Fact>
    Public Sub AddSavesTheRuleOnOkAndNothingOnCancel()
        Using w As New World
            Dim p As New Page(w)
            Click(p.View, "cmdEmailAdd")
            Click(OpenForm(Of DeleteStaleEmails.frmEditStaleEmailRule)(), "cmdCancel")
            ' After Cancel the grid holds only its header row, so Rows.Count is 1.
            Assert.Equal(1, p.Grid.Rows.Count)
            Assert.True(p.Enabled("cmdEmailAdd")(0))

            Click(p.View, "cmdEmailAdd")
            Dim dialog As Form = OpenForm(Of DeleteStaleEmails.frmEditStaleEmailRule)()
            ' A new rule is given the default name "Rule 1".
            Assert.Equal("Rule 1", Find(Of TextBox)(dialog, "txtRuleName").Text)
            Answering(Sub(picker)
                          CType(picker, Redemption.ListPicker).List.SelectedItem = w.Old.FolderPath
                          Click(picker, "cmdOK")
                      End Sub, Sub() Click(dialog, "cmdChooseButton"))
            Click(dialog, "cmdOK")
            ' OK saves the rule to the file at once, with no Apply needed, and the grid shows it
            ' as row 1.
            Assert.Equal(w.Old.EntryID, World.LoadRules().Find(1).FolderEntryId)
            Assert.Equal({"1", "Rule 1"}, {p.Grid(1, 0), p.Grid(1, 1)})
            Assert.Equal({True, True}, p.Enabled("cmdEmailAdd", "cmdEmailEdit"))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickEditsTheSelectedRule()
        Using w As New World
            Dim p As Page = SaveTwoRules(w)
            ' Items is zero-based, while grid rows start after the header, so Items(1) is the EX
            ' rule in row 2.
            p.Grid.Items(1).Selected = True
            Raise(p.Grid, "OnDoubleClick", EventArgs.Empty)
            Dim dialog As Form = OpenForm(Of DeleteStaleEmails.frmEditStaleEmailRule)()
            Assert.Equal("Ann's", Find(Of TextBox)(dialog, "txtRuleName").Text)
            Find(Of TextBox)(dialog, "txtExecutionAge").Text = "9"
            Click(dialog, "cmdOK")
            Assert.Equal(9, World.LoadRules().Find(2).ExecutionAge)
            Assert.Equal("9", p.Grid(2, 3))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedRuleAndTurnsButtonsOffWhenNoneAreLeft()
        Using w As New World
            Dim p As Page = SaveTwoRules(w)
            ' Deleting the first rule renumbers the remaining rule to 1, in the file and in the
            ' grid.
            p.Grid.Items(0).Selected = True
            Click(p.View, "cmdEmailDelete")
            Assert.Equal("Ann's", World.LoadRules().Find(1).Name)
            Assert.Equal({"1", "Ann's"}, {p.Grid(1, 0), p.Grid(1, 1)})
            Click(p.View, "cmdEmailDelete")
            Assert.Equal(0, World.LoadRules().Count)
            ' With no rules left, Run Now, Edit and Delete are all turned off.
            Assert.Equal({False, False, False}, p.Enabled("cmdRunNow", "cmdEmailEdit", "cmdEmailDelete"))
        End Using
    End Sub

    <Fact>
    Public Sub EditsMakeThePageDirtyAndApplySavesThem()
        Using w As New World
            Dim p As New Page(w)
            Find(Of TextBox)(p.View, "txtTimerGranularity").Text = "15"
            Find(Of CheckBox)(p.View, "chkTimerEnabled").Checked = False
            ' Resizing a column counts as an edit, so three changes give three status changes.
            p.Grid.Columns(2).Width = 200
            Assert.True(p.Api.Dirty)
            Assert.Equal(3, p.Host.StatusChanges)
            p.Api.Apply()
            Assert.False(p.Api.Dirty)
            ' Apply saves the settings. ReportWanted keeps its default of "True", and the width of
            ' column 2 is saved as WidthEmailFrom.
            Assert.Equal({"15", "False", "True", "200"}, {World.Setting("TimerGranularity"), World.Setting("TimerEnabled"), World.Setting("ReportWanted"), World.Setting("WidthEmailFrom")})
        End Using
    End Sub

    <Fact>
    Public Sub RunNowDeletesWithProgressAndCompletes()
        Using w As New World
            w.Mail(w.Inbox, "Bob Carter", "bob@example.com", "stale", TimeSpan.FromDays(9))
            Dim p As Page = SaveTwoRules(w)
            Dim label As Control = Find(Of Control)(p.View, "lblRuleName")
            Dim shown As New List(Of String)
            ' Every label text is collected, so progress text that only shows briefly can be
            ' checked after the run ends.
            AddHandler label.TextChanged, Sub() shown.Add(label.Text)
            Click(p.View, "cmdRunNow")
            PumpUntil(Function() label.Text = "Processing complete.")
            ' Progress reads "Rule n of total: name", here for the first of the two rules.
            Assert.Contains("Rule 1 of 2: Bob's", shown)
            Assert.Equal("", World.Subjects(w.Inbox))
            ' After completion, Run Now is turned back on and Cancel is turned off.
            Assert.Equal({True, False}, p.Enabled("cmdRunNow", "cmdCancel"))
        End Using
    End Sub

    <Fact>
    Public Sub RunNowCancelStopsAfterTheCurrentMessage()
        Using w As New World
            For Each subject As String In {"a", "b", "c"}
                w.Mail(w.Inbox, "Bob Carter", "bob@example.com", subject, TimeSpan.FromDays(9))
            Next
            Dim p As Page = SaveTwoRules(w)
            Dim deleted As New Threading.ManualResetEventSlim, cancelled As New Threading.ManualResetEventSlim
            ' On the first deletion the handler signals deleted, then blocks the run for up to ten
            ' seconds on cancelled. That holds the run after one message while Cancel is clicked.
            AddHandler w.Mailbox.Changed, Sub()
                                              deleted.Set()
                                              cancelled.Wait(10000)
                                          End Sub
            Click(p.View, "cmdRunNow")
            PumpUntil(Function() deleted.IsSet)
            Click(p.View, "cmdCancel")
            cancelled.Set()
            PumpUntil(Function() Find(Of Control)(p.View, "lblRuleName").Text = "Cancelled.")
            ' Of the three stale mails only one was deleted before the cancel took effect, so 2
            ' remain and the report says 1.
            Assert.Equal(2, w.Inbox.Messages().Length)
            Assert.Contains("Processing cancelled.  1 were deleted.", IO.File.ReadAllText(World.File("Deleted Emails Report.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub ViewReportStartsInTheFolderLastUsedAndRemembersThePick()
        Using w As New World
            Dim last As String = IO.Directory.CreateDirectory(World.File("last")).FullName
            SaveSetting(World.AppTitle, "DeleteStaleEmails", "MRUReportPath", last)
            Dim picked As String = World.File("Deleted Emails Report.txt")
            IO.File.WriteAllText(picked, "report")
            Dim p As New Page(w)
            Dim startedIn As String = Nothing
            Answering(Sub(f)
                          ' InitialDirectory is read from the page's OpenFileDialog1 while the
                          ' dialog is open, and it matches the saved MRU folder.
                          startedIn = CType(Member(p.View, "OpenFileDialog1"), FileDialog).InitialDirectory
                          ' The file-name box is found by its prefilled text, filled with the full
                          ' path, and then Open is clicked.
                          f.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "Deleted Emails Report.txt").Text = picked
                          Raise(f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open"), "OnClick", EventArgs.Empty)
                      End Sub, Sub() Click(p.View, "cmdViewReport"))
            Assert.Equal(last, startedIn)
            ' MRUReportPath now holds the picked file's folder.
            Assert.Equal(World.DataFolder, World.Setting("MRUReportPath"))
            Assert.Equal({"DeleteStaleEmails.cmdViewReport"}, w.Messages)
            w.Messages.Clear()
        End Using
    End Sub

    <Fact>
    Public Sub HotHelpGoesToTheHostOncePerControlUntilReset()
        Using w As New World
            Dim p As New Page(w)
            ' Any hot help sent while the page loaded is cleared, so only what follows is counted.
            p.Host.HotHelps.Clear()
            Dim runNow As Control = Find(Of Control)(p.View, "cmdRunNow")
            Dim move As New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0)
            Raise(runNow, "OnMouseMove", move)
            ' A second move over the same control sends nothing more.
            Raise(runNow, "OnMouseMove", move)
            Assert.Equal({"Runs all the rules now; the bar below shows the progress."}, p.Host.HotHelps)
            ' The "ResetHelpText" message answers "ok" and lets each control's help be sent again,
            ' so a third move brings the count to 2.
            Assert.Equal("ok", p.Api.SendPropMessage("ResetHelpText", ""))
            Raise(runNow, "OnMouseMove", move)
            Assert.Equal(2, p.Host.HotHelps.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EnabledTurnsThePageOffAndOnWithRunEditDeleteOffWithoutRules()
        Using w As New World
            Dim p As New Page(w)
            ' Disabling the page turns off the docking tab and the Add button. Enabling it turns
            ' Add back on, while Run Now, Edit and Delete stay off because there are no rules.
            p.Api.Enabled = False
            Assert.Equal({False, False}, p.Enabled("C1DockingTab1", "cmdEmailAdd"))
            p.Api.Enabled = True
            Assert.Equal({True, False, False, False}, p.Enabled("cmdEmailAdd", "cmdRunNow", "cmdEmailEdit", "cmdEmailDelete"))
        End Using
    End Sub

    <Fact>
    Public Sub ShownAgainAfterTheModuleSavedARuleReloadsOnce()
        Using w As New World
            Dim p As New Page(w)
            ' The rule and the refresh flag are written as the module writes them after an
            ' inspector save. Hiding and showing the page reloads the grid once and sets the flag
            ' to "False".
            World.SaveRules(w.Rule("Bob's", w.Inbox, "Bob Carter", "bob@example.com", 7, "Days"))
            SaveSetting(World.AppTitle, "DeleteStaleEmails", "RefreshRulesWanted", "True")
            p.View.Visible = False
            p.View.Visible = True
            Assert.Equal("Bob's", p.Grid(1, 1))
            Assert.Equal("False", World.Setting("RefreshRulesWanted"))
        End Using
    End Sub

End Class
