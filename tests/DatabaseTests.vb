Imports Xunit

<Collection("site")>
Public Class DatabaseTests
    Inherits PageTest

    Public Sub New(site As Site)
        MyBase.New(site)
    End Sub

    <Fact>
    Public Sub LicenceAndUserCountsReadTheDatabase()
        Dim page = NewPage()
        Assert.Equal(0, page.QueryNumberOfLicenses())
        Site.Sql("INSERT INTO Licenses (LicenseType, NoLicenses, TrialPeriod) VALUES ('Client Access Licenses', 3, '30 days')")
        ' A licence row with a TrialPeriod is not counted. Clearing it to NULL makes its 3
        ' licences count.
        Assert.Equal(0, page.QueryNumberOfLicenses())
        Site.Sql("UPDATE Licenses SET TrialPeriod = NULL")
        Assert.Equal(3, page.QueryNumberOfLicenses())

        AddUser("CORP\alice", "Alice", "Smith")
        AddUser("CORP\bob", "Bob", "Jones", False)
        ' Both users are counted, including bob, added with False, so the total of 2 does not
        ' depend on that flag.
        Assert.Equal(2, page.QueryNumberOfUsers())
    End Sub

End Class
