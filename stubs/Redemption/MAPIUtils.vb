' Stand-in for the Redemption MAPI library (Interop.Redemption): MAPIUtils, created by
' CreateObject("SSOutlook.SSMAPIUtils").
Imports System.Runtime.InteropServices

Namespace Redemption

    <ComVisible(True), ProgId("SSOutlook.SSMAPIUtils")>
    Public Class MAPIUtils

        ''' <summary>
        ''' Releases the library's objects that are no longer referenced. The stand-in's objects
        ''' hold the host's events only while a handler is attached, so nothing else stays behind.
        ''' </summary>
        Public Sub Cleanup()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

    End Class

End Namespace
