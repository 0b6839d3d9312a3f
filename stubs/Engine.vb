' Stand-in for the engine's own IEngineAPI class, used by the start (Host) and the tests: it hands
' out Outlook's application and keeps the buttons that modules ask for, so that a click calls the
' module's YSButtonAction with that button's id.

Imports ElnetoInterfaceEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace ElnetoEngine

    Public Class CEngineButton
        Public Property [Module] As IModuleAPI
        Public Property Id As Integer
        Public Property Caption As String
        ''' <summary>The explorer or inspector the button was added to.</summary>
        Public Property Window As Object

        Public Sub Click()
            [Module].YSButtonAction(Id, False)
        End Sub
    End Class

    Public Class CEngine
        Implements IEngineAPI

        Private m_olApp As Outlook.Application
        Public ReadOnly Buttons As New List(Of CEngineButton)

        Public Sub New(olApp As Outlook.Application)
            m_olApp = olApp
        End Sub

        Public ReadOnly Property olApp As Outlook.Application Implements IEngineAPI.olApp
            Get
                Return m_olApp
            End Get
        End Property

        Public Sub YSAddButtonExplorer(theModule As IModuleAPI, buttonId As Integer, faceId As Integer, caption As String, beginGroup As Boolean,
                                       explorer As Outlook.Explorer, section As String, friendlyName As String) Implements IEngineAPI.YSAddButtonExplorer
            Buttons.Add(New CEngineButton With {.Module = theModule, .Id = buttonId, .Caption = caption, .Window = explorer})
        End Sub

        Public Sub YSAddButtonInspector(theModule As IModuleAPI, buttonId As Integer, faceId As Integer, caption As String, beginGroup As Boolean,
                                        inspector As Outlook.Inspector, section As String, friendlyName As String) Implements IEngineAPI.YSAddButtonInspector
            Buttons.Add(New CEngineButton With {.Module = theModule, .Id = buttonId, .Caption = caption, .Window = inspector})
        End Sub

        ''' <summary>The buttons added to one explorer or inspector.</summary>
        Public Function ButtonsOf(window As Object) As List(Of CEngineButton)
            Return Buttons.FindAll(Function(b) b.Window Is window)
        End Function
    End Class

End Namespace
