Imports Microsoft.Office.Interop.Outlook

Public Class StartupTests
    Inherits ModuleTest

    ''' <summary>
    ''' The Exchange account is added before the POP3 one, so the expected setting below can show
    ''' that the later account is listed first.
    ''' </summary>
    Private Shared Function OutlookWithTwoAccounts() As Application
        Dim app As New Application()
        app.Session.Accounts.Add(New Account("Work", "Exchange", New AddressEntry("Jane Doe", "jane@contoso.com", "/O=CONTOSO/OU=EXCHANGE/CN=JANE")))
        app.Session.Accounts.Add(New Account("Home", "POP3", New AddressEntry("Jane at home", "jane@example.org")))
        Return app
    End Function

    <Fact>
    Public Sub StartupAndExplorerOpenCollectTheUsersAddressesLaterAccountsFirst()
        StartEngine(OutlookWithTwoAccounts())

        Assert.Equal("42", Setting("AddInId"))
        ' Entries are joined with "; ". The home account gives its name and then its address
        ' twice. The work account gives its name, address and Exchange distinguished name.
        Assert.Equal("Jane at home; jane@example.org; jane@example.org; Jane Doe; jane@contoso.com; /O=CONTOSO/OU=EXCHANGE/CN=JANE", Setting("SelfRemovalNames"))
    End Sub

    <Fact>
    Public Sub SwitchedOffTheModuleCollectsNothing()
        ' Storing "False" under the module's Section switches it off before startup, so no names
        ' are collected.
        SaveSetting(AppTitle, "ElnetoSoftware", Section, "False")
        StartEngine(OutlookWithTwoAccounts())

        Assert.Equal("", Setting("SelfRemovalNames"))
    End Sub
End Class
