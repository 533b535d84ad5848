' Stand-in for the Redemption MAPI library (Interop.Redemption): MAPIUtils, created by
' CreateObject("SSOutlook.SSMAPIUtils").
Imports System.Runtime.InteropServices

Namespace Redemption

    <ComVisible(True), ProgId("SSOutlook.SSMAPIUtils")>
    Public Class MAPIUtils

        Public Sub Cleanup()
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
