' The Search Patients page's jobs, on the running site and the rows of tests/patients.sql.
Public Class SearchPatientsTests

    Private Shared Function Search(ByVal oSite As Site, ByVal dctFields As Dictionary(Of String, String)) As String
        ' Each search first gets the page again, so it posts from a blank form with the page's
        ' current hidden fields.
        Return oSite.PostBack(oSite.GetPage("SearchPatients.aspx"), "btnSearch", dctFields)
    End Function

    ' The message that the page shows; its script must come after #divMessage to find it.
    Private Shared Function Message(ByVal sHtml As String) As String
        ' Searching only after divMessage's id skips any earlier match. The capture stops at the
        ' first apostrophe.
        Return Regex.Match(sHtml.Substring(sHtml.IndexOf("id=""divMessage""")), "\$\('#divMessage'\)\.html\('([^']+)'\)").Groups(1).Value
    End Function

    <Fact>
    Public Sub SignedInUserSeesTheSearchForm()
        Dim sHtml As String = Site.SignedIn().GetPage("SearchPatients.aspx")
        For Each sID In {"txtSearchPatientID", "txtSearchMobile", "txtSearchFullName", "txtAddress", "txtSearchGender", "txtSearchDOB",
                         "txtSearchEmail", "txtSearchNationality", "txtSearchNationalID", "txtSearchServiceNum", "btnSearch", "btnClear"}
            Assert.Contains("id=""" & sID & """", sHtml)
        Next
    End Sub

    <Fact>
    Public Sub NoSessionLandsOnSignIn()
        ' A new Site has no session cookie, so the page has no hospital code to find.
        Dim oSite As New Site
        Dim sHtml As String = oSite.GetPage("SearchPatients.aspx")
        ' Address is the URI of the last request, after any redirects, so it shows where the
        ' browser landed.
        Assert.EndsWith("/Login.aspx", oSite.Address.AbsolutePath)
        Assert.Contains("txtHoCode", sHtml)
    End Sub

    <Fact>
    Public Sub SearchListsMatchesWithPhotoDobAndFlag()
        ' A partial mobile number matches, because mobile uses LIKE.
        Dim sHtml As String = Search(Site.SignedIn(), New Dictionary(Of String, String) From {{"txtSearchMobile", "55501"}})
        Assert.Equal({"OP00000042"}, Site.GridPatients(sHtml))
        Assert.Contains("src='/HospitalImages/PatientPhoto/joanna.jpg'", sHtml)
        Assert.Contains(">05/03/1990</td>", sHtml)
        ' A flagged patient's flag image is shown; the second search checks that an unflagged
        ' patient's flag is hidden with display:none.
        Assert.Matches("<img id=""imgPatFlag""[^>]*class=""PatFlag""\s*/>", sHtml)

        sHtml = Search(Site.SignedIn(), New Dictionary(Of String, String) From {{"txtSearchMobile", "5550077"}})
        Assert.Equal({"0000000077"}, Site.GridPatients(sHtml))
        ' A patient without a photo gets the relative no-photo image.
        Assert.Contains("src='../Img/nophoto.png'", sHtml)
        Assert.Contains("class=""PatFlag""  style='display:none;'", sHtml)
    End Sub

    <Fact>
    Public Sub PatientIDIsConvertedSearchedAndWrittenBack()
        Dim oSite As Site = Site.SignedIn()
        ' These cover letters with digits, digits alone, and text the pattern rejects, which is
        ' only upper-cased and finds nobody.
        For Each kvTyped In New Dictionary(Of String, String) From {{"op42", "OP00000042"}, {"77", "0000000077"}, {"x-1", "X-1"}}
            Dim sHtml As String = Search(oSite, New Dictionary(Of String, String) From {{"txtSearchPatientID", kvTyped.Key}})
            Assert.Equal(kvTyped.Value, Site.FieldValue(sHtml, "txtSearchPatientID"))
            Assert.Equal(If(kvTyped.Key = "x-1", {}, {kvTyped.Value}), Site.GridPatients(sHtml))
        Next
    End Sub

    <Fact>
    Public Sub TextMatchesAnywhereGenderExactly()
        Dim oSite As Site = Site.SignedIn()
        ' Upper-case name text matches two patients; adding a gender narrows the result to one, so
        ' conditions are joined with AND and lower-case input still matches.
        Assert.Equal({"OP00000042", "OP00000043"}, Site.GridPatients(Search(oSite, New Dictionary(Of String, String) From {{"txtSearchFullName", "ANN"}})))
        Assert.Equal({"OP00000042"}, Site.GridPatients(Search(oSite, New Dictionary(Of String, String) From {
            {"txtSearchFullName", "ann"}, {"txtSearchGender", "f"}})))
    End Sub

    <Fact>
    Public Sub DobIsAcceptedOnlyAsDayMonthYear()
        Dim oSite As Site = Site.SignedIn()
        Assert.Equal({"OP00000042"}, Site.GridPatients(Search(oSite, New Dictionary(Of String, String) From {{"txtSearchDOB", "05/03/1990"}})))
        ' An impossible date stops the search even though a valid mobile is also given, so no grid
        ' is drawn.
        Dim sHtml As String = Search(oSite, New Dictionary(Of String, String) From {{"txtSearchDOB", "31/02/1990"}, {"txtSearchMobile", "555"}})
        Assert.Equal("Invalid Date Format", Message(sHtml))
        Assert.Empty(Site.GridPatients(sHtml))
    End Sub

    <Fact>
    Public Sub EmptyAndUnmatchedSearchesSayWhy()
        Dim oSite As Site = Site.SignedIn()
        ' Posting with no fields typed in gives the no-criteria message.
        Assert.Equal("Give atleast one criteria", Message(Search(oSite, New Dictionary(Of String, String))))
        Dim sHtml As String = Search(oSite, New Dictionary(Of String, String) From {{"txtSearchEmail", "nobody@"}})
        Assert.Equal("No patient found in given criteria", Message(sHtml))
        Assert.DoesNotContain("id=""SearchListDiv""", sHtml)
        ' Without its patient table the search fails, and says so.
        Process.Start("mariadb", "cas -e ""RENAME TABLE Patient TO PatientGone""").WaitForExit()
        Try
            Assert.Equal("Failed to Search Patient Details.", Message(Search(oSite, New Dictionary(Of String, String) From {{"txtSearchMobile", "555"}})))
        Finally
            Process.Start("mariadb", "cas -e ""RENAME TABLE PatientGone TO Patient""").WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub LinkFillsOneFieldUpperCasedAndSearches()
        Dim oSite As Site = Site.SignedIn()
        ' SearchBy names the field and SearchValue fills it, and the page searches on load without
        ' a post back.
        Dim sHtml As String = oSite.GetPage("SearchPatients.aspx?SearchBy=Patient Name&SearchValue=joanna")
        Assert.Equal("JOANNA", Site.FieldValue(sHtml, "txtSearchFullName"))
        Assert.Equal({"OP00000042"}, Site.GridPatients(sHtml))
        ' An unknown SearchBy fills no field, so this falls through to the no-criteria message.
        Assert.Equal("Give atleast one criteria", Message(oSite.GetPage("SearchPatients.aspx?SearchBy=ward&SearchValue=joanna")))
    End Sub

    <Fact>
    Public Sub LinkWithoutValueShowsErrorPageAndLogs()
        ' This is the log file's path relative to the test output folder; its line count is taken
        ' first so the test checks only the lines this run adds.
        Dim sLog As String = Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/Error.log")
        Dim iLines As Integer = If(File.Exists(sLog), File.ReadAllLines(sLog).Length, 0)
        Dim oSite As Site = Site.SignedIn()
        Dim sHtml As String = oSite.GetPage("SearchPatients.aspx?SearchBy=mobile")
        Assert.EndsWith("/ErrorForm.aspx", oSite.Address.AbsolutePath)
        Assert.Contains("Failed to Load Search Appointment Details.", sHtml)
        ' Exactly one line is appended per logged error.
        Assert.Equal(iLines + 1, File.ReadAllLines(sLog).Length)
    End Sub

    <Fact>
    Public Sub PagerPageTwoShowsTheEleventhMatchOn()
        Dim oSite As Site = Site.SignedIn()
        Dim sHtml As String = Search(oSite, New Dictionary(Of String, String) From {{"txtSearchNationality", "Pagerland"}})
        Assert.Equal(10, Site.GridPatients(sHtml).Count)
        ' The target and "Page$2" are what the grid's pager posts; ten rows on page one and the
        ' 11th and 12th on page two show a page size of 10.
        Assert.Equal({"PG00000011", "PG00000012"}, Site.GridPatients(oSite.PostBack(sHtml, "grdPatients", New Dictionary(Of String, String), "Page$2")))
    End Sub

    <Fact>
    Public Sub ClearEmptiesFieldsAndHidesList()
        Dim oSite As Site = Site.SignedIn()
        Dim sHtml As String = Search(oSite, New Dictionary(Of String, String) From {{"txtSearchMobile", "555"}, {"txtAddress", "Springfield"}})
        ' Rows come in patient-number order, and digits sort before letters.
        Assert.Equal({"0000000077", "OP00000042"}, Site.GridPatients(sHtml))
        sHtml = oSite.PostBack(sHtml, "btnClear", New Dictionary(Of String, String))
        ' The empty joined text means that both fields were cleared.
        Assert.Equal("", Site.FieldValue(sHtml, "txtSearchMobile") & Site.FieldValue(sHtml, "txtAddress"))
        Assert.DoesNotContain("id=""SearchListDiv""", sHtml)
    End Sub

End Class
