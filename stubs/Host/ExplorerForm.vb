' The start's stand-in for Outlook's explorer window: the folders, the current folder's messages
' (several selectable: Explorer.Selection), the buttons the module asked for, and Options. Opening
' a message shows it in an inspector window with the module's inspector button.

Imports ElnetoInterfaceEngine
Imports ElnetoEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Lists the mailbox's folders and the current folder's messages, copies the selected rows into the
''' explorer's Selection, and turns each engine button registered for a window into a form button
''' whose click calls the module. OnLoad calls YSExplorerOpen before reading the buttons, so only
''' buttons registered by then appear. Mailbox.Changed goes through BeginInvoke because a deletion
''' may happen off the UI thread.
''' </summary>
Public Class ExplorerForm
    Inherits Form

    Private m_engine As CEngine
    Private m_module As IModuleAPI
    Private m_explorer As Outlook.Explorer
    Private m_options As OptionsForm
    Private WithEvents lstFolders As New ListBox With {.Dock = DockStyle.Left, .Width = 240, .DisplayMember = "FolderPath"}
    Private WithEvents lvwMessages As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
    Private pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}

    Public Sub New(engine As CEngine, theModule As IModuleAPI, mailbox As Mailbox)
        m_engine = engine
        m_module = theModule
        m_explorer = engine.olApp.ActiveExplorer()
        Text = "Explorer"
        Size = New Size(900, 500)
        For Each column As String In {"From", "Address", "Subject", "Received"}
            lvwMessages.Columns.Add(column, 150)
        Next
        Controls.AddRange({lvwMessages, lstFolders, pnlButtons})
        lstFolders.Items.AddRange(mailbox.Folders)
        AddHandler mailbox.Changed, Sub() BeginInvoke(New MethodInvoker(AddressOf ShowMessages))
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        m_module.YSExplorerOpen(m_explorer)
        AddButtons(pnlButtons, m_explorer)
        Dim options As New Button With {.Text = "Options...", .AutoSize = True}
        AddHandler options.Click, AddressOf ShowOptions
        pnlButtons.Controls.Add(options)
        lstFolders.SelectedItem = m_explorer.CurrentFolder
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_module.YSShutdown()
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub AddButtons(panel As FlowLayoutPanel, window As Object)
        For Each engineButton As CEngineButton In m_engine.ButtonsOf(window)
            Dim button As New Button With {.Text = engineButton.Caption, .AutoSize = True}
            AddHandler button.Click, Sub() engineButton.Click()
            panel.Controls.Add(button)
        Next
    End Sub

    Private Sub ShowMessages()
        lvwMessages.Items.Clear()
        For Each mail As Outlook.MailItem In m_explorer.CurrentFolder.Messages()
            lvwMessages.Items.Add(New ListViewItem({mail.SenderName, mail.SenderEmailAddress, mail.Subject, mail.ReceivedTime.ToString("g")}) With {.Tag = mail})
        Next
    End Sub

    Private Sub lstFolders_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFolders.SelectedIndexChanged
        m_explorer.CurrentFolder = CType(lstFolders.SelectedItem, Outlook.Folder)
        ShowMessages()
    End Sub

    Private Sub lvwMessages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwMessages.SelectedIndexChanged
        Dim items As New List(Of Object)
        For Each row As ListViewItem In lvwMessages.SelectedItems
            items.Add(row.Tag)
        Next
        m_explorer.Selection = New Outlook.Selection(items.ToArray())
    End Sub

    Private Sub lvwMessages_DoubleClick(sender As Object, e As EventArgs) Handles lvwMessages.DoubleClick
        Dim mail As Outlook.MailItem = CType(lvwMessages.SelectedItems(0).Tag, Outlook.MailItem)
        Dim inspector As New Outlook.Inspector With {.CurrentItem = mail}
        m_engine.olApp.ActiveInspector = inspector
        m_module.YSInspectorOpen(inspector)
        Dim window As New Form With {.Text = mail.Subject, .Size = New Size(500, 300)}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
        AddButtons(buttons, inspector)
        window.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill,
            .Text = "From: " & mail.SenderName & " <" & mail.SenderEmailAddress & ">" & vbCrLf & "Received: " & mail.ReceivedTime & vbCrLf & "Subject: " & mail.Subject})
        window.Controls.Add(buttons)
        AddHandler window.Activated, Sub() m_engine.olApp.ActiveInspector = inspector
        window.Show(Me)
    End Sub

    Private Sub ShowOptions(sender As Object, e As EventArgs)
        If m_options Is Nothing Then m_options = New OptionsForm(m_engine)
        m_options.ShowDialog(Me)
    End Sub
End Class
