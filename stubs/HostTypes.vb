' Stand-ins for host types that the module only receives and passes on: Outlook's Explorer and
' Inspector windows, the host's hot-key stroke and its item event selector. They carry no members.
Namespace Microsoft.Office.Interop.Outlook
    Public Class Explorer
    End Class
    Public Class Inspector
    End Class
End Namespace

Namespace HookLibrary
    Public Class KeyStroke
    End Class
End Namespace

Namespace EventSelectors
    Public Enum EventSelectorType
        None
    End Enum
End Namespace
