' Stand-in for the Redemption MAPI library's utilities, created by its ProgId. There is no MAPI
' session here, so Cleanup has nothing to release.
Namespace Redemption

    <System.Runtime.InteropServices.ProgId("SSOutlook.SSMAPIUtils")> Public Class MAPIUtils

        Public Sub Cleanup()
        End Sub

    End Class

End Namespace
