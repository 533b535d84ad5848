Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace ElnetoShared

    ''' <summary>Properties of the Outlook session and its items beyond the object model's own.</summary>
    Public Class CExtendedMAPIProperties

        ''' <summary>
        ''' True when Outlook is connected to an Exchange server now: online, or cached and
        ''' connected. No Exchange, offline and disconnected answer False.
        ''' </summary>
        Public Function IsOutlookConnectedToExchange(ByVal olApp As Outlook.Application) As Boolean
            Dim theApp As Object = olApp
            Dim mode As Outlook.OlExchangeConnectionMode = CType(theApp.GetNamespace("MAPI").ExchangeConnectionMode, Outlook.OlExchangeConnectionMode)
            Select Case mode
                Case Outlook.OlExchangeConnectionMode.olOnline,
                     Outlook.OlExchangeConnectionMode.olCachedConnectedHeaders,
                     Outlook.OlExchangeConnectionMode.olCachedConnectedDrizzle,
                     Outlook.OlExchangeConnectionMode.olCachedConnectedFull
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The SMTP address of the profile's current user, read through a MAPI session that
        ''' shares Outlook's logon; when the user has none, that of the default store's account.
        ''' </summary>
        Public Function GetCurrentUserSMTPAddress(ByVal olApp As Outlook.Application) As String
            Dim theApp As Object = olApp
            Dim session As Object = CreateObject("SSOutlook.SSRDOSession")
            session.MAPIOBJECT = theApp.GetNamespace("MAPI").MAPIOBJECT
            Dim address As String = CStr(session.CurrentUser.SMTPAddress)
            If address = "" Then
                address = CStr(session.Stores.DefaultStore.StoreAccount.CurrentUser.SMTPAddress)
            End If
            Return address
        End Function

        ''' <summary>
        ''' The item's subject without its reply or forward prefix, as MAPI normalizes it: a
        ''' prefix of one to three letters ending in a colon and a space, such as "RE: ",
        ''' "FW: " or "Fwd: ", is taken off. "Re: Lunch" gives "Lunch"; "Lunch" stays.
        ''' </summary>
        Public Function GetNormalizedSubject(ByVal theItem As Object) As String
            Dim subject As String = CStr(theItem.Subject)
            If subject Is Nothing Then Return ""
            Dim colon As Integer = subject.IndexOf(":"c)
            If colon >= 1 AndAlso colon <= 3 AndAlso subject.Length > colon + 1 AndAlso subject(colon + 1) = " "c Then
                For i As Integer = 0 To colon - 1
                    If Not Char.IsLetter(subject(i)) Then Return subject
                Next
                Return subject.Substring(colon + 2)
            End If
            Return subject
        End Function

    End Class

End Namespace
