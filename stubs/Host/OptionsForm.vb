' The start's stand-in for the engine's options dialog: it creates the module's property page by
' name as the engine does and is the page's host (engine, OutlookApplication, OnStatusChange,
' SetHotHelp). The page is kept, so it is shown again each time the dialog opens.

Imports ElnetoInterfaceEngine
Imports ElnetoEngine

''' <summary>
''' Creates the module's page by ProgID and hosts it, enables Apply from the page's Dirty, and
''' applies on OK or Apply; the Enabled box sets the page's Enabled, and each showing resets its
''' help text.
''' </summary>
Public Class OptionsForm
    Inherits Form

    Private m_engine As CEngine
    Private m_page As IModulePropAPI
    Private lblHelp As New Label With {.Dock = DockStyle.Bottom, .Height = 36}
    Private WithEvents chkEnabled As New CheckBox With {.Text = "Enabled", .Checked = True, .AutoSize = True}
    Private WithEvents cmdOK As New Button With {.Text = "OK"}
    Private WithEvents cmdApply As New Button With {.Text = "Apply", .Enabled = False}

    Public Sub New(engine As CEngine)
        m_engine = engine
        Text = "Options - Delete Stale Emails"
        m_page = CType(CreateObject("UC1_NET.UC1"), IModulePropAPI)
        m_page.SetHost(Me)
        Dim page As Control = CType(m_page, Control)
        ClientSize = New Size(page.Width, page.Height + 70)
        page.Dock = DockStyle.Fill
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        buttons.Controls.AddRange({chkEnabled, cmdOK, cmdApply})
        Controls.AddRange({page, lblHelp, buttons})
    End Sub

    Public ReadOnly Property engine As IEngineAPI
        Get
            Return m_engine
        End Get
    End Property

    Public ReadOnly Property OutlookApplication As Object
        Get
            Return m_engine.olApp
        End Get
    End Property

    Public Sub OnStatusChange()
        cmdApply.Enabled = m_page.Dirty
    End Sub

    Public Sub SetHotHelp(hotHelp As String, errorState As String)
        lblHelp.Text = hotHelp
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible Then m_page.SendPropMessage("ResetHelpText", "")
    End Sub

    Private Sub chkEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnabled.CheckedChanged
        m_page.Enabled = chkEnabled.Checked
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        m_page.Apply()
        OnStatusChange()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        m_page.Apply()
        OnStatusChange()
        Close()
    End Sub
End Class
