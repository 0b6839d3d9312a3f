Imports System.Reflection
Imports ElnetoEngine
Imports ElnetoInterfaceEngine
Imports DeleteStaleEmails.DeleteStaleEmailsShared
Imports Outlook = Microsoft.Office.Interop.Outlook

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test's world: what earlier tests left forgotten, a mailbox with Inbox, Inbox\Old and two
''' address book entries, Outlook and the engine over it; Start creates the module as the engine does.
''' </summary>
Public Class World
    Implements IDisposable

    ''' <summary>
    ''' Shared, so every World and the Shared helpers use the same settings key and data folder,
    ''' which the tests clear and read.
    ''' </summary>
    Public Shared ReadOnly AppTitle As String = ElnetoShared.CYSUtil.YSUtil_GetAppTitle()
    Public Shared ReadOnly DataFolder As String = ElnetoShared.CYSUtil.YSUtil_GetAppDataFolder(False)
    ''' <summary>
    ''' Initializers run in declaration order: the mailbox comes first, Inbox comes before its child
    ''' Old, and Outlook and the engine are built over the filled mailbox.
    ''' </summary>
    Public ReadOnly Mailbox As New Mailbox
    Public ReadOnly Inbox As Outlook.Folder = Mailbox.AddFolder("\\Mailbox\Inbox")
    Public ReadOnly Old As Outlook.Folder = Mailbox.AddFolder("\\Mailbox\Inbox\Old")
    Public ReadOnly Bob As Redemption.RDOAddressEntry = Mailbox.AddAddressEntry("Bob Carter", "SMTP", "bob@example.com")
    Public ReadOnly Ann As Redemption.RDOAddressEntry = Mailbox.AddAddressEntry("Ann Lee", "EX", "/o=Org/cn=ann")
    Public ReadOnly OlApp As New Outlook.Application(Mailbox)
    Public ReadOnly Engine As New CEngine(OlApp)
    ''' <summary>
    ''' Set only by Start; Dispose shuts the module down only when it was started.
    ''' </summary>
    Public [Module] As IModuleAPI
    ''' <summary>The titles of the message boxes shown, each closed at once; a test that expects one takes it out.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Holds forms already closed, so a form still listed in Application.OpenForms while it closes
    ''' is not counted twice.
    ''' </summary>
    Private m_closed As New List(Of Form)
    ''' <summary>
    ''' A Windows Forms timer ticks only while messages are pumped. A modal message box pumps
    ''' through its own loop, so boxes shown during a test are caught within about 100 ms.
    ''' </summary>
    Private WithEvents m_watch As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub m_watch_Tick(sender As Object, e As EventArgs) Handles m_watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            ' Message boxes are recognised by their form's type name; each one is recorded by its
            ' title and closed as if answered.
            If TypeName(f) = "MessageBoxForm" AndAlso f.Visible AndAlso Not m_closed.Contains(f) Then
                m_closed.Add(f)
                Messages.Add(f.Text)
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each test starts from nothing: stored settings and the rules, report and log files are
    ''' removed.
    ''' </summary>
    Public Sub New()
        ' DeleteSetting raises an error when nothing is stored for the app title, which here only
        ' means there is nothing to clear.
        Try
            DeleteSetting(AppTitle)
        Catch
        End Try
        For Each name As String In {"DeleteStaleEmailRules.xml", "Deleted Emails Report.txt", "DeleteStaleEmails.log"}
            IO.File.Delete(File(name))
        Next
    End Sub

    Public Function Start() As World
        ' Creates the module by its COM name, starts it with the engine, then opens the active
        ' explorer, in that order. Returning Me lets a test write New World().Start().
        [Module] = CType(CreateObject("DeleteStaleEmails.CDeleteStaleEmails"), IModuleAPI)
        [Module].YSStartup(Engine)
        [Module].YSExplorerOpen(OlApp.ActiveExplorer())
        Return Me
    End Function

    Public Function Mail(folder As Outlook.Folder, name As String, address As String, subject As String, age As TimeSpan) As Outlook.MailItem
        ' The mail's time is now minus age, so nine days against a seven-day rule makes it stale.
        Return Mailbox.AddMail(folder, name, address, "SMTP", subject, Now - age)
    End Function

    Public Function Rule(name As String, folder As Outlook.Folder, senderName As String, senderAddress As String, age As Integer,
                         units As String, Optional senderEntryId As String = "") As CStaleEmailRule
        ' The rule points at the folder by path, entry id and store id. The sender type is always
        ' SMTP, and the entry id stays empty unless one is given.
        Return New CStaleEmailRule With {.Name = name, .FolderPath = folder.FolderPath, .FolderEntryId = folder.EntryID, .FolderStoreId = folder.StoreID,
            .SenderName = senderName, .SenderAddress = senderAddress, .SenderEmailAddressType = "SMTP", .SenderEntryId = senderEntryId,
            .ExecutionAge = age, .ExecutionAgeUnits = units}
    End Function

    ''' <summary>Saves the rules as the page and the module do, numbered in order.</summary>
    Public Shared Sub SaveRules(ParamArray rules() As CStaleEmailRule)
        Dim rs As New CStaleEmailRules
        For Each r As CStaleEmailRule In rules
            ' ExecutionOrder runs 1, 2, 3 in argument order; Find and Remove work on these
            ' numbers.
            r.ExecutionOrder = rs.Count + 1
            rs.Add(r)
        Next
        ' Writes the rules file that LoadFromXML reads back.
        rs.Save()
    End Sub

    Public Shared Function LoadRules() As CStaleEmailRules
        Dim rs As New CStaleEmailRules
        ' Asserting here makes a test fail at the load rather than later on a missing rule.
        Assert.True(rs.LoadFromXML())
        Return rs
    End Function

    Public Shared Function Setting(key As String) As String
        ' Reads the section that OneStaleMail writes to; an absent key gives an empty string.
        Return GetSetting(AppTitle, "DeleteStaleEmails", key, "")
    End Function

    Public Shared Function File(name As String) As String
        Return IO.Path.Combine(DataFolder, name)
    End Function

    Public Shared Function Subjects(folder As Outlook.Folder) As String
        ' Joins the subjects with commas, in the order Messages returns them.
        Return String.Join(",", Array.ConvertAll(folder.Messages(), Function(m) m.Subject))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Shutting the module down while the watcher still runs lets any message box shown then be
        ' closed and recorded.
        If [Module] IsNot Nothing Then [Module].YSShutdown()
        m_watch.Dispose()
        ' Any message box a test did not take out of Messages fails the test here.
        Assert.Empty(Messages)
        ' Remaining forms are disposed so that none carries over into the next test.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            f.Dispose()
        Next
    End Sub
End Class

''' <summary>The members the page calls on its host, recorded.</summary>
Public Class TestHost
    Public engine As Object
    Public OutlookApplication As Object
    ''' <summary>
    ''' Counts calls to OnStatusChange.
    ''' </summary>
    Public StatusChanges As Integer
    Public HotHelps As New List(Of String)

    Public Sub OnStatusChange()
        StatusChanges += 1
    End Sub

    ''' <summary>
    ''' Keeps each hot help text in order and drops the error state.
    ''' </summary>
    Public Sub SetHotHelp(hotHelp As String, errorState As String)
        HotHelps.Add(hotHelp)
    End Sub
End Class

Public Module UI
    ''' <summary>Runs action, answering once each form that opens meanwhile (modal dialogs among them).</summary>
    Public Sub Answering(answer As Action(Of Form), action As Action)
        ' Forms already open are marked as seen, so only forms that appear during action are
        ' answered, each one once. Message boxes are left to World's watcher.
        Dim seen As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        ' The timer ticks while action's modal dialogs pump messages, which lets a dialog opened
        ' by action be answered before action returns.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If f.Visible AndAlso Not seen.Contains(f) AndAlso TypeName(f) <> "MessageBoxForm" Then
                                           seen.Add(f)
                                           answer(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Disposed even if action fails, so no answers reach forms opened afterwards.
            timer.Dispose()
        End Try
    End Sub

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Searches all nested controls. A missing name fails on index 0, and a control of another
        ' type fails the cast.
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(parent As Control, name As String)
        Raise(Find(Of Button)(parent, name), "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Raises a control's event through its protected On... method, as a user's action does.</summary>
    Public Sub Raise(control As Control, method As String, e As EventArgs)
        ' The method is looked up by name with exactly the argument's type, so e must be the type
        ' the On method declares, as EventArgs.Empty is for OnClick. Protected methods are found
        ' through NonPublic.
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    Public Function Member(obj As Object, name As String) As Object
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        ' A field is tried first and then a property, public or not; a name that is neither fails.
        Dim field As FieldInfo = obj.GetType().GetField(name, flags)
        If field IsNot Nothing Then Return field.GetValue(obj)
        Return obj.GetType().GetProperty(name, flags).GetValue(obj)
    End Function

    Public Function OpenForm(Of T As Form)() As T
        ' Takes the last form of that type listed in Application.OpenForms; if none is open, the
        ' call fails.
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>Pumps messages until done holds, for ten seconds at the most.</summary>
    Public Sub PumpUntil(done As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(10)
        ' DoEvents lets timers and forms run between checks, and the short sleep keeps the loop
        ' from spinning. If done still fails after ten seconds, the assertion fails the test.
        While Not done() AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(done())
    End Sub
End Module
