' Stand-in for the host's ElnetoInterfaceEngine library: the contracts between the Outlook add-in
' host and its modules, with only the members that CDupElim implements.
Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' The host engine; a module only keeps the reference handed to YSStartup.
    ''' </summary>
    Public Interface IEngineAPI
    End Interface

    ''' <summary>
    ''' What the host calls on a module it has created by its ProgId.
    ''' </summary>
    Public Interface IModuleAPI
        ReadOnly Property Key() As String
        ReadOnly Property RegistryName() As String
        ReadOnly Property FriendlyName() As String
        ReadOnly Property User() As String
        ReadOnly Property Version() As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

End Namespace
