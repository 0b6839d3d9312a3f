Imports DeleteStaleEmails
Imports DeleteStaleEmails.DeleteStaleEmailsShared

''' <summary>The rule dialog's jobs, through its buttons.</summary>
Public Class DialogTests

    ''' <summary>
    ''' Open builds the dialog on the world's MAPI namespace and the given rule, then shows it
    ''' without blocking so the test can keep setting controls. Each AllDone result is added to the
    ''' caller's list, so several dialogs can share one list and its order shows which dialog
    ''' closed, and how.
    ''' </summary>
    Private Shared Function Open(w As World, rule As CStaleEmailRule, results As List(Of MsgBoxResult)) As frmEditStaleEmailRule
        Dim dialog As New frmEditStaleEmailRule With {.olNamespace = w.OlApp.GetNamespace("MAPI"), .staleEmailRule = rule}
        ' AllDone passes its result ByRef, so the lambda must declare the parameter ByRef to match
        ' the event's signature.
        AddHandler dialog.AllDone, Sub(ByRef result As MsgBoxResult) results.Add(result)
        dialog.Show()
        Return dialog
    End Function

    <Fact>
    Public Sub OkWritesTheRuleAndCancelLeavesIt()
        Using w As New World
            Dim rule As CStaleEmailRule = w.Rule("r", w.Old, "Bob Carter", "bob@example.com", 7, "Days", w.Bob.EntryID)
            Dim results As New List(Of MsgBoxResult)
            Dim dialog As frmEditStaleEmailRule = Open(w, rule, results)
            ' Only name, age and units are edited, so the later check can show that OK leaves the
            ' folder and sender fields as the rule had them.
            Find(Of TextBox)(dialog, "txtRuleName").Text = "Quick"
            Find(Of TextBox)(dialog, "txtExecutionAge").Text = "90"
            Find(Of ComboBox)(dialog, "cboExecutionAgeUnits").Text = "Minutes"
            Click(dialog, "cmdOK")
            ' Folder path and entry ID still come from the Old folder, and the sender entry ID
            ' still comes from the address entry the rule was built with; OK wrote the three
            ' edited fields and nothing else.
            Assert.Equal({"Quick", "Minutes", w.Old.FolderPath, w.Old.EntryID, "Bob Carter", w.Bob.EntryID},
                         {rule.Name, rule.ExecutionAgeUnits, rule.FolderPath, rule.FolderEntryId, rule.SenderName, rule.SenderEntryId})
            ' The text "90" reaches the rule as the number 90 in ExecutionAge.
            Assert.Equal(90, rule.ExecutionAge)
            Assert.True(dialog.IsDisposed)

            ' The dialog is reopened on the same rule object, which already holds the name
            ' "Quick", to show that Cancel throws away the edit to "Changed".
            dialog = Open(w, rule, results)
            Find(Of TextBox)(dialog, "txtRuleName").Text = "Changed"
            Click(dialog, "cmdCancel")
            Assert.Equal("Quick", rule.Name)
            ' One shared list shows that each dialog raised AllDone exactly once, first Ok and
            ' then Cancel.
            Assert.Equal({MsgBoxResult.Ok, MsgBoxResult.Cancel}, results.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ANonNumericAgeOrNoFolderShowsTheErrorAndStaysOpen()
        Using w As New World
            Dim results As New List(Of MsgBoxResult)
            ' The first dialog has a folder but is given a non-numeric age. The second rule sets
            ' no folder fields at all.
            Dim dialog As frmEditStaleEmailRule = Open(w, w.Rule("r", w.Inbox, "Bob", "", 7, "Days"), results)
            Find(Of TextBox)(dialog, "txtExecutionAge").Text = "seven"
            Click(dialog, "cmdOK")
            Dim noFolder As New CStaleEmailRule With {.Name = "n", .ExecutionAge = 1, .ExecutionAgeUnits = "Days"}
            Dim second As frmEditStaleEmailRule = Open(w, noFolder, results)
            Click(second, "cmdOK")
            ' The message loop is kept running until both errors have been recorded, before
            ' anything is checked.
            PumpUntil(Function() w.Messages.Count = 2)
            ' Both errors are recorded with the same source text, so this checks the count and the
            ' source rather than which check failed.
            Assert.Equal({"DeleteStaleEmails.EditStaleEmailRule.Load", "DeleteStaleEmails.EditStaleEmailRule.Load"}, w.Messages)
            Assert.False(dialog.IsDisposed Or second.IsDisposed)
            ' Neither dialog raised AllDone, and both stay open for the user to correct.
            Assert.Empty(results)
            w.Messages.Clear()
        End Using
    End Sub

    <Fact>
    Public Sub ChooseFolderPreselectsTheRulesFolder()
        Using w As New World
            Dim rule As CStaleEmailRule = w.Rule("r", w.Old, "Bob", "", 7, "Days")
            Dim dialog As frmEditStaleEmailRule = Open(w, rule, New List(Of MsgBoxResult))
            Dim preselected As Object = Nothing
            ' The picker given to the first lambda is the one opened by the click in the second.
            ' Reading SelectedItem before changing it captures what the dialog preselected from
            ' the rule's folder.
            Answering(Sub(picker)
                          preselected = CType(picker, Redemption.ListPicker).List.SelectedItem
                          CType(picker, Redemption.ListPicker).List.SelectedItem = w.Inbox.FolderPath
                          Click(picker, "cmdOK")
                      End Sub, Sub() Click(dialog, "cmdChooseButton"))
            Assert.Equal(w.Old.FolderPath, preselected)
            ' The chosen path shows in the folder box at once, but the rule only gets the folder's
            ' EntryID when OK is pressed.
            Assert.Equal(w.Inbox.FolderPath, Find(Of TextBox)(dialog, "txtFolderName").Text)
            Click(dialog, "cmdOK")
            Assert.Equal(w.Inbox.EntryID, rule.FolderEntryId)
        End Using
    End Sub

    <Fact>
    Public Sub SelectSenderPreselectsTheCurrentSenderAndTakesTheChoice()
        Using w As New World
            Dim rule As CStaleEmailRule = w.Rule("r", w.Inbox, "Bob Carter", "bob@example.com", 7, "Days", w.Bob.EntryID)
            Dim dialog As frmEditStaleEmailRule = Open(w, rule, New List(Of MsgBoxResult))
            Dim preselected As Object = Nothing
            Answering(Sub(picker)
                          preselected = CType(picker, Redemption.ListPicker).List.SelectedItem
                          ' The picker lists senders by display name, so the choice is made by
                          ' name.
                          CType(picker, Redemption.ListPicker).List.SelectedItem = "Ann Lee"
                          Click(picker, "cmdOK")
                      End Sub, Sub() Click(dialog, "cmdSelectFrom"))
            Assert.Equal("Bob Carter", preselected)
            Assert.Equal("Ann Lee", Find(Of TextBox)(dialog, "txtFromEmail").Text)
            ' Raising OnValidated acts as if the user left the box. After a picker choice it has
            ' to keep the chosen address entry rather than treat the text as typed, as the
            ' typed-sender test shows.
            Raise(Find(Of TextBox)(dialog, "txtFromEmail"), "OnValidated", EventArgs.Empty)
            Click(dialog, "cmdOK")
            ' A picked sender is stored with type "EX", and its address and entry ID come from the
            ' chosen address entry.
            Assert.Equal({"Ann Lee", "EX", w.Ann.Address, w.Ann.EntryID}, {rule.SenderName, rule.SenderEmailAddressType, rule.SenderAddress, rule.SenderEntryId})
            Assert.Empty(w.Inbox.Messages())

            ' A sender whose address entry is gone is preselected by name.
            preselected = Nothing
            ' The entry ID "A-gone" matches no address entry, so the preselection falls back to
            ' the rule's sender name. Accepting the picker as it stands then resolves that name to
            ' a real entry ID.
            dialog = Open(w, w.Rule("r", w.Inbox, "Bob Carter", "", 7, "Days", "A-gone"), New List(Of MsgBoxResult))
            Answering(Sub(picker)
                          preselected = CType(picker, Redemption.ListPicker).List.SelectedItem
                          Click(picker, "cmdOK")
                      End Sub, Sub() Click(dialog, "cmdSelectFrom"))
            Click(dialog, "cmdOK")
            ' The inline rule was not kept in a variable, so it is read back through the dialog's
            ' staleEmailRule.
            Assert.Equal({"Bob Carter", w.Bob.EntryID}, {preselected, dialog.staleEmailRule.SenderEntryId})
        End Using
    End Sub

    <Fact>
    Public Sub ATypedSenderBecomesAnSmtpSender()
        Using w As New World
            Dim rule As CStaleEmailRule = w.Rule("r", w.Inbox, "Ann Lee", w.Ann.Address, 7, "Days", w.Ann.EntryID)
            Dim dialog As frmEditStaleEmailRule = Open(w, rule, New List(Of MsgBoxResult))
            Dim from As TextBox = Find(Of TextBox)(dialog, "txtFromEmail")
            ' In the "Name <address>" form, the whole text becomes SenderName and only the part
            ' inside the angle brackets becomes SenderAddress.
            from.Text = "Cy Dee <cy.dee@example.com>"
            ' A key press marks the text as typed by hand before validation turns it into a
            ' sender.
            Raise(from, "OnKeyPress", New KeyPressEventArgs(">"c))
            Raise(from, "OnValidated", EventArgs.Empty)
            Click(dialog, "cmdOK")
            ' A typed sender becomes SMTP, and its entry ID is cleared, so the rule no longer
            ' points at the address entry it had before.
            Assert.Equal({"Cy Dee <cy.dee@example.com>", "SMTP", "cy.dee@example.com", ""}, {rule.SenderName, rule.SenderEmailAddressType, rule.SenderAddress, rule.SenderEntryId})

            ' A pasted sender counts as typed, and any top-level domain is taken.
            dialog = Open(w, rule, New List(Of MsgBoxResult))
            from = Find(Of TextBox)(dialog, "txtFromEmail")
            ' SelectAll followed by Paste replaces the whole text without any key press event, yet
            ' validation still treats it as typed.
            from.SelectAll()
            from.Paste("dee@example.museum")
            Raise(from, "OnValidated", EventArgs.Empty)
            Click(dialog, "cmdOK")
            ' With a bare address, SenderName and SenderAddress both hold the text. The ".museum"
            ' address shows that a top-level domain longer than three letters is accepted.
            Assert.Equal({"dee@example.museum", "dee@example.museum"}, {rule.SenderName, rule.SenderAddress})
        End Using
    End Sub

End Class
