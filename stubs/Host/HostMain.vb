' The start: a stand-in for the engine and Outlook's windows, which can't be had here. It loads a
' mailbox file (the first argument, else Sample.mailbox beside it), creates the module by name as
' the engine does, and shows the mailbox in an explorer window.

Imports ElnetoInterfaceEngine
Imports ElnetoEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

Module HostMain
    <STAThread>
    Sub Main(args() As String)
        Dim mailbox As Mailbox = Mailbox.Load(If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.mailbox")))
        Dim engine As New CEngine(New Outlook.Application(mailbox))
        Dim theModule As IModuleAPI = CType(CreateObject("DeleteStaleEmails.CDeleteStaleEmails"), IModuleAPI)
        theModule.YSStartup(engine)
        Application.Run(New ExplorerForm(engine, theModule, mailbox))
    End Sub
End Module
