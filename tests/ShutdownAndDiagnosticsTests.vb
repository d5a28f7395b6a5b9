Imports System.IO
Imports Microsoft.Office.Interop.Outlook

''' <summary>Jobs 12 and 13: shutdown, and the module's diagnostic calls.</summary>
Public Class ShutdownAndDiagnosticsTests
    Inherits ModuleTest

    ''' <summary>
    ''' Message 1 is selected in the explorer and message 2 is opened in its own window, so both
    ''' ways the module watches items were in use before shutdown.
    ''' </summary>
    <Fact>
    Public Sub AfterShutdownNoEventOfAFormerlyWatchedItemReachesTheModule()
        Dim desk As New Desk("message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com",
                             "message Inbox | Offsite | Mia Wong | Jane Doe; Ravi Patel | | Jane Doe | jane.doe@contoso.com | IPM.Note | 102")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        desk.Message(2).Display()

        ' Shutdown runs before the User helper exists. Any prompt raised by a handler that
        ' survived shutdown would therefore show up in user.Seen, while Click still has to return
        ' a reply.
        desk.Engine.Shutdown()
        Using user As New User("No")
            Assert.NotNull(desk.Message(1).Click("ReplyAll"))
            Assert.NotNull(desk.Message(2).Click("ReplyAll"))
            Assert.Empty(user.Seen)
        End Using
    End Sub

    ''' <summary>
    ''' Only a primary Exchange mailbox store adds the three mailbox lines after the
    ''' secondary-address header. A non-Exchange store ends the log at that header.
    ''' </summary>
    <Theory>
    <InlineData(OlExchangeStoreType.olPrimaryExchangeMailbox, True)>
    <InlineData(OlExchangeStoreType.olNotExchange, False)>
    Public Sub GetSMTPAddressesLogsEveryAccountAndTheExchangeMailboxes(storeType As OlExchangeStoreType, mailboxesLogged As Boolean)
        Dim log As String = Path.GetTempFileName()
        SaveSetting(AppTitle, "ElnetoSoftware", "LogFilePathName", log)
        Dim desk As New Desk("person Jane (news) | jane@news.mediagroup.example", "account Media | IMAP | Jane (news)")
        desk.Outlook.Session.Store.ExchangeStoreType = storeType
        desk.Outlook.Session.Store.ServerDN = "/O=CONTOSO/OU=EXCHANGE/CN=Configuration/CN=Servers/CN=MAIL1"
        ' The log is emptied after the Desk is built, so anything written before this point is
        ' dropped and only output from GetSMTPAddresses is compared.
        File.WriteAllText(log, "")

        Using user As New User()
            CType(desk.Engine.Module, CReplyToAllMonitor).GetSMTPAddresses()
            Assert.Empty(user.Seen)
        End Using
        ' Each line is cut to the text after its "GetAllAddresses: " marker, which is 17
        ' characters long, so whatever precedes the marker is ignored.
        Dim lines = File.ReadAllLines(log).Select(Function(line) line.Substring(line.IndexOf("GetAllAddresses: ") + 17)).ToList()
        ' Each account's address is followed by its match result. Only the account whose address
        ' equals the person added above reports True. The first two accounts are not created in
        ' this test, so Desk supplies them itself.
        Dim expected As New List(Of String) From {
            "Email address: jane.doe@contoso.com for Jane Doe (Contoso); Account type = Exchange", "Match found: False",
            "Email address: jane@example.org for Jane at home; Account type = IMAP", "Match found: False",
            "Email address: jane@news.mediagroup.example for Media; Account type = IMAP", "Match found: True",
            "Now checking secondary SMTP addresses: /O=CONTOSO/OU=EXCHANGE/CN=Configuration/CN=Servers/CN=MAIL1"}
        If mailboxesLogged Then expected.AddRange({
            "Jane Doe - /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=JANE.DOE",
            "Ravi Patel - /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=RAVI.PATEL",
            "Mia Wong - /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=MIA.WONG"})
        Assert.Equal(expected, lines)
    End Sub

    <Fact>
    Public Sub TheReceivedByFieldsAndTheMachineNameAreRead()
        Dim desk As New Desk("message Inbox | Budget | Ravi Patel | Jane Doe | | Jane Doe | jane.doe@contoso.com",
                             "message Inbox | Lunch | Ravi Patel | Jane Doe | ")
        ' The RDO session reuses Outlook's MAPI object, so the RDO items wrap the same two
        ' messages the module's getters read.
        Dim session As New Redemption.RDOSession With {.MAPIOBJECT = desk.Outlook.Session.MAPIOBJECT}
        Dim [module] = CType(desk.Engine.Module, CReplyToAllMonitor)
        Dim received = session.GetRDOObjectFromOutlookObject(desk.Message(1)), none = session.GetRDOObjectFromOutlookObject(desk.Message(2))

        ' Message 2 has no received-by fields, so both getters are expected to return empty
        ' strings for it.
        Assert.Equal({"jane.doe@contoso.com", "Jane Doe", "", ""}, {[module].GetPR_RECEIVED_BY_EMAIL_ADDRESS_W(received), [module].GetPR_RECEIVED_BY_NAME_W(received), [module].GetPR_RECEIVED_BY_EMAIL_ADDRESS_W(none), [module].GetPR_RECEIVED_BY_NAME_W(none)})
        Assert.Equal(Environment.MachineName, [module].GetMachineName())
    End Sub
End Class
