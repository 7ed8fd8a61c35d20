Imports Microsoft.Xrm.Sdk
Imports Microsoft.Xrm.Sdk.Query

''' <summary>Adding a card, reading, searching and updating records, and their notes and images.</summary>
Public Class RecordTests

    <Fact>
    Public Sub AddsAContactWithItsNewCompanyNotesAndImages()
        Dim crm = Connected()
        Dim company = Unique("Globex")
        Dim front = TempFile({1, 2, 3}), back = TempFile({4, 5}), picture = TempFile({6})
        ' The first name is 60 characters, and the last five arguments name images with their file
        ' paths.
        Assert.True(crm.addcontact(New String("A"c, 60), "Martin", "Buyer", "1 Road", "Floor 2", "", "Springfield", "12345", "IL", "USA",
                                   "555-0100", "555-0101", "555-0102", "555-0199", "anne@globex.example", "www.globex.example",
                                   "anne.skype", company, "Likes golf", "f.jpg", front, "b.jpg", back, "p.jpg", picture))
        Dim id As New Guid(crm.GetcontactidFromAddContact())

        Dim contact = Record("contact", id)
        ' The name is cut to 50, the contact firstname length in the INI's MetaData-FieldLength
        ' section.
        Assert.Equal(New String("A"c, 50), contact("firstname"))
        Assert.Equal("555-0199", contact("mobilephone"))
        ' A new company name creates an account that takes the card's address, second phone and
        ' website, and names the new contact as its primary contact.
        Dim companyRef As EntityReference = contact("parentcustomerid")
        Assert.Equal(company, companyRef.Name)
        Dim account = Record("account", companyRef.Id)
        Assert.Equal("1 Road", account("address1_line1"))
        Assert.Equal("555-0101", account("telephone2"))
        Assert.Equal("www.globex.example", account("websiteurl"))
        Assert.Equal(id, CType(account("primarycontactid"), EntityReference).Id)

        ' Skype is stored as a text note with subject "Skype", and the card's notes as a note with
        ' an empty subject.
        Assert.Equal("anne.skype", TextNote(id, "Skype"))
        Assert.Equal("Likes golf", TextNote(id, ""))
        Dim images = ImagesOf(id)
        ' Each image becomes a document note keyed by its file name.
        Assert.Equal({"b.jpg", "f.jpg", "p.jpg"}, images.Keys.OrderBy(Function(k) k))
        Assert.Equal(New Byte() {4, 5}, images("b.jpg"))

        ' A second card with the same company links to the existing account and leaves its primary
        ' contact unchanged.
        Dim second = AddCard(crm, "Bob", "Brown", company)
        Assert.Equal(companyRef.Id, CType(Record("contact", second)("parentcustomerid"), EntityReference).Id)
        Assert.Equal(id, CType(Record("account", companyRef.Id)("primarycontactid"), EntityReference).Id)
    End Sub

    <Fact>
    Public Sub AddsALeadWithItsCompanyAsText()
        ' With Lead selected, the company is kept as text in companyname, cut to 100 characters,
        ' and no account is created.
        Dim crm = Connected("Lead")
        Dim company = Unique("Initech") & New String("x"c, 100)
        Dim id = AddCard(crm, "Peter", "Gibbons", company)
        Dim lead = Record("lead", id)
        Assert.Equal(company.Substring(0, 100), lead("companyname"))
        Assert.Equal("Peter Gibbons", lead("fullname"))
        Dim query As New QueryExpression("account") With {.ColumnSet = New ColumnSet("name")}
        ' Unique("Initech") is 16 characters: 7 letters, a space and 8 hex digits. Its prefix
        ' therefore matches only this test's company.
        query.Criteria.AddCondition("name", ConditionOperator.Like, company.Substring(0, 16) & "%")
        Assert.Empty(Service.RetrieveMultiple(query).Entities)
    End Sub

    <Fact>
    Public Sub ReadsBackWhatWasStored()
        Dim crm = Connected()
        Dim company = Unique("Umbrella")
        ' Adds a contact whose notes span two lines.
        Dim id = AddCard(crm, "Alice", "Abernathy", company, "alice@umbrella.example", "alice.a", "First line" & vbCrLf & "Second line")

        Dim count = crm.CountContacts()
        ' Walks the 0-based indexes until the loaded id matches. AndAlso reads Getcontactid only
        ' after GetAContact succeeds.
        Dim index = Enumerable.Range(0, CInt(count)).First(Function(i) crm.GetAContact(i) AndAlso crm.Getcontactid() = id.ToString())
        Assert.True(crm.GetAContact(index))
        Assert.Equal("Alice", crm.Getfirstname())
        Assert.Equal("alice@umbrella.example", crm.Getemailaddress1())
        Assert.Equal(company, crm.Getparentcustomer())
        Assert.Equal("alice.a", crm.Getskype())
        ' Notes come back as subject, CRLF, text. The empty subject leaves a leading CRLF.
        Assert.Equal(vbCrLf & "First line" & vbCrLf & "Second line", crm.Getnotes())
        ' Dates are formatted as yyyy-MM-ddTHH:mm:ss with no zone.
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d$", crm.Getdatecreation())

        Assert.True(crm.GetAContactFromContactid(id.ToString()))
        Assert.Equal("Abernathy", crm.Getlastname())
        Using dialogs = ClosingDialogs()
            Assert.False(crm.GetAContactFromContactid(Guid.NewGuid().ToString()))
            ' An unknown id and an index equal to the count each give False after one message box.
            Assert.False(crm.GetAContact(CInt(count)))
            Assert.Equal({"message", "message"}, dialogs.Seen)
        End Using
    End Sub

    Private Shared Function Walk(crm As imp_exp) As List(Of String)
        Dim ids As New List(Of String)
        ' Reads ids until the list returns "", advancing both date lists in step. It checks each
        ' modified date's format.
        While crm.get_Next_IDs_forgetcontactsFromQuery() Is Nothing
            crm.get_Next_DateModif_forgetcontactsFromQuery()
            crm.get_Next_DateCreation_forgetcontactsFromQuery()
            Assert.Matches("^\d{4}-\d\d-\d\dT", crm.Getdatemodif())
            ids.Add(crm.Getcontactid())
        End While
        Return ids
    End Function

    <Fact>
    Public Sub SearchesByEachFilter()
        Dim crm = Connected()
        Dim first = Unique("Carol"), company = Unique("Hooli")
        Dim carol = AddCard(crm, first, "Smith", company, first.Replace(" ", "") & "@hooli.example").ToString()
        Dim other = AddCard(crm, first, "Jones", Unique("Pied Piper")).ToString()

        Assert.True(crm.getcontactsFromQuery(first, "", "", ""))
        ' Two matches make is_there_more_than_one_result True. Once the list is drained it is
        ' False and the id list gives "".
        Assert.True(crm.is_there_more_than_one_result_from_getcontactsFromQuery())
        Assert.Equal({carol, other}.OrderBy(Function(s) s), Walk(crm).OrderBy(Function(s) s))
        Assert.False(crm.is_there_more_than_one_result_from_getcontactsFromQuery())
        Assert.Equal("", crm.get_Next_IDs_forgetcontactsFromQuery())

        ' The last-name filter is matched regardless of case, "jones" against "Jones".
        Assert.True(crm.getcontactsFromQuery(first, "jones", "", ""))
        Assert.Equal({other}, Walk(crm))
        ' The email filter is also matched regardless of case.
        Assert.True(crm.getcontactsFromQuery("", "", first.Replace(" ", "") & "@HOOLI.example", ""))
        Assert.Equal({carol}, Walk(crm))
        ' The company filter narrows the search to the contact linked to an account of that name.
        Assert.True(crm.getcontactsFromQuery(first, "", "", company))
        Assert.Equal({carol}, Walk(crm))
        ' A company that does not exist still returns True, with an empty list.
        Assert.True(crm.getcontactsFromQuery(first, "", "", Unique("Nobody Inc")))
        Assert.Empty(Walk(crm))

        Assert.True(crm.getcontactsFromQuery(first, "", "", ""))
        ' Each clearcoll method empties its own list, so all three get_Next_ methods then give "".
        Assert.True(crm.clearcoll_forgetcontactsFromQuery())
        Assert.True(crm.clearcoll_forgetcontactsFromQueryDateModif())
        Assert.True(crm.clearcoll_forgetcontactsFromQueryDateCreation())
        Assert.Equal("", crm.get_Next_IDs_forgetcontactsFromQuery())
        Assert.Equal("", crm.get_Next_DateModif_forgetcontactsFromQuery())
        Assert.Equal("", crm.get_Next_DateCreation_forgetcontactsFromQuery())
    End Sub

    <Fact>
    Public Sub UpdatesFieldsCompanySkypeNotesAndImages()
        Dim crm = Connected()
        Dim id = AddCard(crm, "Dan", "Old", Unique("Vandelay"), "", "dan.old", "First note")
        Dim newCompany = Unique("Kramerica")
        ' Empty strings in the update leave those fields blank. A new company, Skype, note and
        ' front image are passed.
        Assert.True(crm.UpdateAContact(id.ToString(), "Daniel", "New", "CEO", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                       "dan.new", newCompany, "Second note", "f2.jpg", New Byte() {9, 9}, "", Nothing, "", Nothing))
        Dim contact = Record("contact", id)
        ' fullname is rebuilt from the new first and last names.
        Assert.Equal("Daniel New", contact("fullname"))
        Assert.Equal("CEO", contact("jobtitle"))
        Assert.Equal(newCompany, CType(contact("parentcustomerid"), EntityReference).Name)
        Assert.Equal("dan.new", TextNote(id, "Skype"))
        ' The new note is added beside the old one rather than replacing it.
        Assert.Equal({"First note", "Second note"}, NotesOf(id).Where(Function(n) Not n("isdocument") AndAlso n("subject") = "").Select(Function(n) CStr(n("notetext"))).OrderBy(Function(s) s))
        Assert.Equal(New Byte() {9, 9}, ImagesOf(id)("f2.jpg"))

        ' An empty Skype removes the Skype note, while an empty company keeps the existing account
        ' link.
        Assert.True(crm.UpdateAContact(id.ToString(), "Daniel", "New", "CEO", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                       "", "", "", "", Nothing, "", Nothing, "", Nothing))
        Assert.DoesNotContain(NotesOf(id), Function(n As Microsoft.Xrm.Sdk.Entity) n("subject") = "Skype")
        Assert.Equal(newCompany, CType(Record("contact", id)("parentcustomerid"), EntityReference).Name)

        Dim leadIni = TempFile({})
        ' The copy selects Lead and lowers only the contact firstname length to 5.
        File.WriteAllText(leadIni, File.ReadAllText(IniFor("Lead")).Replace("[MetaData-FieldLength-contact]" & vbLf & "firstname=50", "[MetaData-FieldLength-contact]" & vbLf & "firstname=5"))
        Dim leads As New imp_exp()
        Assert.True(leads.getCRMService(Captions, leadIni))
        Dim lead = AddCard(leads, "Sam", "Old", Unique("Initrode"))
        Assert.True(leads.UpdateAContact(lead.ToString(), "Samantha", "New", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                         "", "Initrode", "", "", Nothing, "", Nothing, "", Nothing))
        ' "Samantha" has 8 characters and is kept whole, so the contact length does not apply to a
        ' lead.
        Assert.Equal("Samantha", Record("lead", lead)("firstname"))
        Assert.Equal("Initrode", Record("lead", lead)("companyname"))
    End Sub

    <Fact>
    Public Sub NotesAndImagesOfARecord()
        Dim crm = Connected()
        Dim id = AddCard(crm, "Erin", "Notes", "")
        ' setnotes adds one note per subject, and getnotes returns the Skype note apart from the
        ' others.
        Assert.True(crm.setnotes("Call on Monday", "Follow-up", id))
        Assert.True(crm.setnotes("erin.n", "Skype", id))
        Assert.True(crm.setnotes("Bring samples", "Visit", id))
        Dim text As String = Nothing, skype As String = Nothing
        Assert.True(crm.getnotes(id, text, skype))
        ' Other notes are joined as subject, CRLF and text, with a blank line between notes.
        Assert.Equal("Follow-up" & vbCrLf & "Call on Monday" & vbCrLf & vbCrLf & "Visit" & vbCrLf & "Bring samples", text)
        Assert.Equal("erin.n", skype)

        ' sendimage reads the file at the given path, while sendimageAsBytes stores the bytes it
        ' is given.
        Assert.True(crm.sendimage("", "", TempFile({1, 1, 2}), "scan.png", id))
        Assert.True(crm.sendimageAsBytes("", "", New Byte() {3, 5, 8}, "photo.png", id))
        Dim images = ImagesOf(id)
        Assert.Equal(New Byte() {1, 1, 2}, images("scan.png"))
        Assert.Equal(New Byte() {3, 5, 8}, images("photo.png"))
        Dim copy = TempFile({})
        ' write_file_from_base64 decodes the base64 string into the file at that path.
        Assert.True(Helpers.write_file_from_base64(Convert.ToBase64String(images("photo.png")), copy))
        Assert.Equal(New Byte() {3, 5, 8}, File.ReadAllBytes(copy))
        Dim front As String = "none", back As String = "none", picture As String = "none"
        ' getimages returns True but leaves all three variables at "none" for these images.
        Assert.True(crm.getimages(id, front, back, picture))
        Assert.Equal({"none", "none", "none"}, {front, back, picture})

        Using dialogs = ClosingDialogs()
            ' A missing image file gives False after one message box.
            Assert.False(crm.sendimage("", "", "/nowhere/scan.png", "scan.png", id))
            Assert.Equal({"message"}, dialogs.Seen)
        End Using
    End Sub

End Class
