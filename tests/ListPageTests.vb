Imports System.IO
Imports Xunit

''' <summary>One test a job of the list pages, through the running site.</summary>
Public Class ListPageTests

    ''' <summary>Filters the grid of a page to one run's names, then adds a record through the insert form.</summary>
    Private Shared Function AddRecord(page As String, doc As String, ParamArray values As String()) As String
        ' InitInsert is the grid's command name that opens the insert form. The second post sends
        ' the form's fields with btnInsert's name and value, as a browser includes the submit
        ' button that was clicked.
        doc = Post(page, doc, "RadGrid1", "InitInsert")
        Return Post(page, doc, "", "", values.Concat({"btnInsert", "Insert"}).ToArray())
    End Function

    Private Shared Function EditRecord(page As String, doc As String, name As String, ParamArray values As String()) As String
        ' Edit$ plus the row's index on the shown page is the argument of the grid's Edit link, so
        ' the record must be on the current page.
        doc = Post(page, doc, "RadGrid1", "Edit$" & RowIndex(doc, name))
        Return Post(page, doc, "", "", values.Concat({"btnUpdate", "Update"}).ToArray())
    End Function

    Private Shared Function Filtered(page As String, prefix As String) As String
        ' RadGrid1$filter0 names the first column's filter box. The grid then keeps the rows whose
        ' first-column text contains prefix, ignoring case.
        Return Post(page, [Get](page), "RadGrid1", "Filter", "RadGrid1$filter0", prefix)
    End Function

    <Theory>
    <InlineData("Hospital.aspx", "Hospital")>
    <InlineData("MedicUnit.aspx", "MedicUnit")>
    Public Sub Places_are_added_and_edited(page As String, table As String)
        Dim run = Unique("Place")
        Dim doc = Filtered(page, run)
        doc = AddRecord(page, doc, "txtName", run & " A", "txtCity", "Salem", "ddlState", "OR", "ddlCounty", "2", "txtZip", "97301", "txtPhoneNumber", "503-555-0100", "chkActive", "on")
        doc = AddRecord(page, doc, "txtName", run & " B", "txtCity", "Bend", "ddlState", "WA", "chkActive", "on")
        ' Empty county and zip and Nothing for the checkbox clear those fields. The database query
        ' below expects NULL for both and Active false.
        doc = EditRecord(page, doc, run & " A", "txtName", run & " C", "txtAddress", "1 Main St", "ddlCounty", "", "txtZip", "", "chkActive", Nothing)
        Assert.Matches("<td>" & run & " B</td><td></td><td>Bend</td><td>WA</td><td></td><td></td>", doc)
        ' The optional empty cell lets one pattern fit both pages, since the Hospital model has a
        ' Fax property that MedicUnit lacks.
        Assert.Matches("<td>" & run & " C</td><td>1 Main St</td><td>Salem</td><td>OR</td><td></td><td></td><td>503-555-0100</td>(<td></td>)?<td>False</td>", doc)
        ' Renaming A to C edited the row in place, so the old name is gone.
        Assert.DoesNotContain(run & " A", doc)
        Assert.Equal("1", Query("SELECT count(*) FROM " & table & " WHERE Name = $1 AND Zip IS NULL AND CountyId IS NULL AND NOT Active", run & " C"))
    End Sub

    <Fact>
    Public Sub Proposed_senders_are_added_and_edited_under_unique_names()
        ' Must equal the page's message exactly, since the test checks for the whole text.
        Const Page = "ProposedSender.aspx", Duplicate = "The Sender's Name is already assigned to another record. Names must be unique."
        Dim run = Unique("Sender")
        Dim doc = Filtered(Page, run)
        doc = AddRecord(Page, doc, "txtName", run & " One", "txtAddress1", "2 Oak Ave", "txtPhone", "503-555-0101", "txtExt", "12", "ddlState", "OR", "chkActive", "on")
        doc = AddRecord(Page, doc, "txtName", run & " Two")
        doc = EditRecord(Page, doc, run & " Two", "txtCity", "Eugene", "ddlState", "ID")
        Assert.Matches("<td>" & run & " One</td><td>2 Oak Ave</td><td></td><td></td><td>OR</td><td></td><td>503-555-0101</td><td>12</td>", doc)
        Assert.Matches("<td>" & run & " Two</td><td></td><td></td><td>Eugene</td><td>ID</td>", doc)
        Assert.DoesNotContain(Duplicate, doc)

        ' Same name as run One, but upper-cased and padded with spaces. The duplicate check
        ' ignores both, and the rejected form keeps the entries as typed, spaces included.
        doc = AddRecord(Page, doc, "txtName", "  " & run.ToUpper() & " ONE ")
        Assert.Contains(Duplicate, doc)
        Assert.Contains("value=""  " & run.ToUpper() & " ONE """, doc)
        doc = EditRecord(Page, Filtered(Page, run), run & " Two", "txtName", run & " one ")
        Assert.Contains(Duplicate, doc)
        ' Two rows prove that neither the rejected insert nor the rejected rename reached the
        ' table.
        Assert.Equal("2", Query("SELECT count(*) FROM ProposedSender WHERE lower(Name) LIKE lower($1)", run & "%"))
        Assert.Equal(run & " Two", Query("SELECT Name FROM ProposedSender WHERE City = 'Eugene' AND Name LIKE $1", run & "%"))
        ' An empty name with a city equal to run. No row with that city may appear, so a nameless
        ' record is not saved.
        AddRecord(Page, doc, "txtName", "", "txtCity", run)
        Assert.Equal("0", Query("SELECT count(*) FROM ProposedSender WHERE City = $1", run))
    End Sub

    <Fact>
    Public Sub Verified_signers_are_added_and_edited_under_unique_names()
        Const Page = "VerifiedSigners.aspx", Duplicate = "The Signer's Name is already assigned to another record. Names must be unique."
        Dim run = Unique("Signer")
        Dim doc = Filtered(Page, run)
        doc = AddRecord(Page, doc, "txtName", run & " One", "ddlCert", "3", "txtLicense", "OR-1, WA-2", "dtLicenseExpireDate", "2027-06-30", "chkActive", "on")
        doc = AddRecord(Page, doc, "txtName", run & " Two", "ddlCert", "1")
        doc = EditRecord(Page, doc, run & " One", "ddlCert", "2", "dtLicenseExpireDate", "2028-01-15")
        ' The date cell is matched only by its year, which leaves the page's date format open.
        Assert.Matches("<td>" & run & " One</td><td>2</td><td>OR-1, WA-2</td><td>[^<]*2028[^<]*</td><td>True</td><td>True</td>", doc)
        ' The date and CertID are joined into one value, so one query checks both edited fields.
        Assert.Equal("2028-01-15 2", Query("SELECT to_char(LicenseExpireDate, 'YYYY-MM-DD') || ' ' || CertID FROM SigningPhys WHERE Name = $1", run & " One"))
        Assert.Equal("True", Query("SELECT LicenseExpireDate IS NULL FROM SigningPhys WHERE Name = $1", run & " Two"))

        doc = AddRecord(Page, doc, "txtName", " " & run.ToUpper() & " TWO  ", "ddlCert", "1")
        Assert.Contains(Duplicate, doc)
        doc = EditRecord(Page, Filtered(Page, run), run & " One", "txtName", run.ToLower() & " two")
        Assert.Contains(Duplicate, doc)
        Assert.Equal("2", Query("SELECT count(*) FROM SigningPhys WHERE lower(Name) LIKE lower($1)", run & "%"))
    End Sub

    <Theory>
    <InlineData("PCP.aspx", "PCP")>
    <InlineData("NotFoundReason.aspx", "NotFoundReason")>
    <InlineData("RequestReason.aspx", "RequestReason")>
    <InlineData("SignatureRelationship.aspx", "SignatureRelationship")>
    Public Sub Lists_are_added_and_edited(page As String, table As String)
        Dim name = Unique(table)
        Dim doc = AddRecord(page, [Get](page), "txtName", name, "chkActive", "on")
        Assert.Equal("True", Query("SELECT Active FROM " & table & " WHERE Name = $1", name))
        ' Posted to RadAjaxManager1, this raises its AjaxRequest event with RebindAndNavigate as
        ' the argument.
        doc = Post(page, doc, "RadAjaxManager1", "RebindAndNavigate")
        doc = EditRecord(page, doc, name, "txtName", name & " edited", "chkActive", Nothing)
        Assert.Equal("False", Query("SELECT Active FROM " & table & " WHERE Name = $1", name & " edited"))
        Assert.Contains("<td>" & name & " edited</td><td>False</td>", doc)
    End Sub

    <Fact>
    Public Sub Grids_page_sort_filter_and_navigate()
        Dim run = Unique("Paged")
        ' Twelve rows, 00 to 11, under one prefix. The first page shows 00 to 09 and the second
        ' shows 10 and 11, which fits ten rows a page.
        For i = 0 To 11
            Query("INSERT INTO Hospital (Name, Active) VALUES ($1, true)", run & " " & i.ToString("00"))
        Next
        Const Page = "Hospital.aspx"
        ' The upper-cased prefix checks that filtering ignores case.
        Dim doc = Filtered(Page, run.ToUpper())
        Assert.Contains(run & " 09", doc)
        Assert.DoesNotContain(run & " 10", doc)
        doc = Post(Page, doc, "RadGrid1", "Page$1")
        Assert.Contains(run & " 11", doc)
        Assert.DoesNotContain(run & " 09", doc)
        ' Two sorts on Name leave the order descending, 11 down to 00, while the grid stays on its
        ' second page. That page holds the eleventh and twelfth rows of the order, 01 then 00, and
        ' 11 has moved to the first page.
        doc = Post(Page, doc, "RadGrid1", "Sort$Name")
        doc = Post(Page, doc, "RadGrid1", "Sort$Name")
        Assert.Matches("(?s)" & run & " 01</td>.*" & run & " 00</td>", doc)
        Assert.DoesNotContain(run & " 11", doc)
        doc = Post(Page, doc, "RadAjaxManager1", "RebindAndNavigate")
        ' After the rebind request, the test expects the first page in ascending order again.
        Assert.Matches("(?s)" & run & " 00</td>.*" & run & " 09</td>", doc)
        Assert.DoesNotContain(run & " 10", doc)

        For i = 0 To 10
            Query("INSERT INTO PCP (Name, Active) VALUES ($1, true)", run & " " & i.ToString("00"))
        Next
        ' A plain load must not show the eleventh new PCP row, while the rebind request must.
        doc = [Get]("PCP.aspx")
        Assert.DoesNotContain(run & " 10", doc)
        doc = Post("PCP.aspx", doc, "RadAjaxManager1", "RebindAndNavigate")
        Assert.Contains(run & " 10", doc)
    End Sub

    <Fact>
    Public Sub An_error_is_shown_and_emailed()
        ' POLST_MAIL_DIR must name the directory where mail is dropped as .eml files; the test
        ' counts those files before and after.
        Dim mail = Environment.GetEnvironmentVariable("POLST_MAIL_DIR")
        Dim before = Directory.GetFiles(mail, "*.eml").Length
        ' An empty certificate choice must make the save fail, show a message starting with
        ' Error:, and leave exactly one new .eml file.
        Dim doc = AddRecord("VerifiedSigners.aspx", [Get]("VerifiedSigners.aspx"), "txtName", Unique("Signer"), "ddlCert", "")
        Assert.Contains("Error: ", doc)
        Assert.Equal(before + 1, Directory.GetFiles(mail, "*.eml").Length)
    End Sub

    <Theory>
    <InlineData("MedicUnit.aspx", "chkActive", "on")>
    <InlineData("Hospital.aspx", "chkActive", "on")>
    <InlineData("ProposedSender.aspx", "chkActive", "on")>
    <InlineData("VerifiedSigners.aspx", "ddlCert", "1")>
    <InlineData("SignatureRelationship.aspx", "chkActive", "on")>
    Public Sub Lookup_lists_are_cached_until_a_save(page As String, field As String, value As String)
        Dim renamed = Unique("Idaho")
        ' Opening the MedicUnit insert form first lets the State list be cached before the rename
        ' below.
        Dim doc = Post("MedicUnit.aspx", [Get]("MedicUnit.aspx"), "RadGrid1", "InitInsert")
        Try
            Query("UPDATE State SET Name = $1 WHERE Id = 'ID'", renamed)
            doc = Post("Hospital.aspx", [Get]("Hospital.aspx"), "RadGrid1", "InitInsert")
            ' The Hospital form still shows the old name, so the list comes from the cache, not
            ' the database.
            Assert.DoesNotContain(renamed, doc)
            ' A save on any of the listed pages must clear the cache, after which the renamed
            ' state appears.
            doc = AddRecord(page, [Get](page), "txtName", Unique("Saved"), field, value)
            doc = Post("Hospital.aspx", [Get]("Hospital.aspx"), "RadGrid1", "InitInsert")
            Assert.Contains(renamed, doc)
        Finally
            ' Restores the row only; a cached list still holds the renamed entry until the next
            ' save clears it.
            Query("UPDATE State SET Name = 'Idaho' WHERE Id = 'ID'")
        End Try
    End Sub
End Class
