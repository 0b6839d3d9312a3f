' Stand-in for the engine's interface library ElnetoInterfaceEngine: the interfaces a module
' (IModuleAPI) and its property page (IModulePropAPI) implement, and the one the engine hands them
' (IEngineAPI), with the members that the module and the page use.

Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace ElnetoInterfaceEngine

    Public Class EventSelectors
        Public Enum EventSelectorType
            ItemAdd
        End Enum
    End Class

    Public Interface IModuleAPI
        ReadOnly Property Key As String
        ReadOnly Property RegistryName As String
        ReadOnly Property FriendlyName As String
        ReadOnly Property User As String
        ReadOnly Property Version As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean,
                             ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

    Public Interface IModulePropAPI
        ReadOnly Property Dirty As Boolean
        WriteOnly Property Enabled As Boolean
        Sub Apply()
        Sub LoadValues()
        Sub SetHost(ByRef theHost As Object)
        Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String
    End Interface

    Public Interface IEngineAPI
        ReadOnly Property olApp As Outlook.Application
        Sub YSAddButtonExplorer(ByVal theModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String,
                                ByVal beginGroup As Boolean, ByVal explorer As Outlook.Explorer, ByVal section As String, ByVal friendlyName As String)
        Sub YSAddButtonInspector(ByVal theModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String,
                                 ByVal beginGroup As Boolean, ByVal inspector As Outlook.Inspector, ByVal section As String, ByVal friendlyName As String)
    End Interface

End Namespace
