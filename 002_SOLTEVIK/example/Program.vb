''' <summary>
''' Plays the host's part: connects imp_exp to Dynamics CRM, adds the cards, reads the records back,
''' searches them, updates the first one and reads the entity's metadata.
''' Usage: SOLTEVIK.Example.exe [--dialog] ini-file card-file...
''' </summary>
Module Program

    ''' <summary>
    ''' Fifteen pipe-separated captions for the login dialog, in the order splitLngStr reads them.
    ''' The tests show that the first becomes the dialog title, the second the connection-type label
    ''' and the last the Cancel button. The combo box lists the third, fifth, sixth and seventh.
    ''' </summary>
    Private ReadOnly Captions As String = "Connect to Dynamics CRM|Connection type|Online (Office 365)|Online|On premises|On premises (Windows login)|Internet-facing (IFD)|Server URL|User name|Password|Domain|Device ID|Device password|OK|Cancel"

    ''' <summary>
    ''' Every card starts with these 25 keys. They are in the same order as the parameters of
    ''' addcontact, which Main passes one by one.
    ''' </summary>
    Private ReadOnly CardKeys As String() = {"firstname", "lastname", "jobtitle", "address1_line1", "address1_line2", "address1_line3",
        "address1_city", "address1_postalcode", "address1_stateorprovince", "address1_country", "telephone1", "telephone2", "fax",
        "mobilephone", "emailaddress1", "websiteurl", "skype", "company", "notes", "image_front_filename", "image_front_path",
        "image_back_filename", "image_back_path", "image_picture_filename", "image_picture_path"}

    ''' <summary>
    ''' Reads a card file of key=value lines. A value keeps everything after the first '=', so it
    ''' may itself contain '='. Keys are not trimmed and compare with case, so "firstname = Bob"
    ''' stores the key "firstname " and leaves firstname empty.
    ''' </summary>
    Private Function ReadCard(path As String) As Dictionary(Of String, String)
        Dim card As New Dictionary(Of String, String)
        For Each key As String In CardKeys
            ' Presetting every key to "" lets Main index c("...") without a KeyNotFoundException
            ' when a card omits a field.
            card(key) = ""
        Next
        For Each line As String In File.ReadAllLines(path)
            Dim eq As Integer = line.IndexOf("="c)
            ' eq > 0 skips lines with no '=' and lines that start with '='. A two-character \n in
            ' the value becomes CRLF, so "notes=Line1\nLine2" gives a two-line note.
            If eq > 0 Then card(line.Substring(0, eq)) = line.Substring(eq + 1).Replace("\n", vbCrLf)
        Next
        Return card
    End Function

    ''' <summary>
    ''' Prints whatever record imp_exp last loaded, through GetAContact, GetAContactFromContactid or
    ''' the search loop. It must follow one of those calls.
    ''' </summary>
    Private Sub PrintRecord(crm As imp_exp)
        Console.WriteLine("  id={0} name={1} {2} title={3} company={4}", crm.Getcontactid(), crm.Getfirstname(), crm.Getlastname(), crm.Getjobtitle(), crm.Getparentcustomer())
        Console.WriteLine("  address={0} / {1} / {2}, {3} {4} {5} {6}", crm.Getaddress1_line1(), crm.Getaddress1_line2(), crm.Getaddress1_line3(),
                          crm.Getaddress1_postalcode(), crm.Getaddress1_city(), crm.Getaddress1_stateorprovince(), crm.Getaddress1_country())
        Console.WriteLine("  phone={0} phone2={1} fax={2} mobile={3} email={4} web={5} skype={6}", crm.Gettelephone1(), crm.Gettelephone2(),
                          crm.Getfax(), crm.Getmobilephone(), crm.Getemailaddress1(), crm.Getwebsiteurl(), crm.Getskype())
        ' Turns CRLF back into a literal \n so a multi-line note prints on one line, the reverse
        ' of ReadCard.
        Console.WriteLine("  notes={0}", crm.Getnotes().Replace(vbCrLf, "\n"))
        Console.WriteLine("  created={0} modified={1} front={2} back={3} picture={4}", crm.Getdatecreation(), crm.Getdatemodif(),
                          crm.GetfrontIMG(), crm.GetbackIMG(), crm.GetpicIMG())
    End Sub

    ''' <summary>
    ''' Exit codes: 2 for bad usage, 1 when connecting fails, 0 when every step has run.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' --dialog counts only as the first argument, and it is removed before the positional
        ' arguments are read.
        Dim forceDialog As Boolean = args.Length > 0 AndAlso args(0) = "--dialog"
        If forceDialog Then args = args.Skip(1).ToArray()
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SOLTEVIK.Example.exe [--dialog] ini-file card-file...")
            Return 2
        End If

        Dim crm As New imp_exp()
        ' The forceDlgFlag prefix makes splitLngStr report a forced dialog. The tests show that
        ' the login dialog then opens even when the stored settings would connect. args(0) is the
        ' INI with the field mapping.
        Dim connected As Boolean = crm.getCRMService(If(forceDialog, Helpers.forceDlgFlag & "|", "") & Captions, args(0))
        Console.WriteLine("getCRMService: " & connected)
        If Not connected Then Return 1

        ' All cards are read before anything is added, so a missing card file throws before any
        ' record is created. ToList keeps them for the search and the update below.
        Dim cards = args.Skip(1).Select(AddressOf ReadCard).ToList()
        For Each c In cards
            Dim added As Boolean = crm.addcontact(c("firstname"), c("lastname"), c("jobtitle"), c("address1_line1"), c("address1_line2"), c("address1_line3"),
                c("address1_city"), c("address1_postalcode"), c("address1_stateorprovince"), c("address1_country"), c("telephone1"), c("telephone2"),
                c("fax"), c("mobilephone"), c("emailaddress1"), c("websiteurl"), c("skype"), c("company"), c("notes"),
                c("image_front_filename"), c("image_front_path"), c("image_back_filename"), c("image_back_path"),
                c("image_picture_filename"), c("image_picture_path"))
            Console.WriteLine("addcontact {0} {1}: {2}, id {3}", c("firstname"), c("lastname"), added, crm.GetcontactidFromAddContact())
        Next

        Dim count As Long = crm.CountContacts()
        Console.WriteLine("CountContacts: " & count)
        ' CountContacts is a Long narrowed to Integer. GetAContact is 0-based and loads the record
        ' at that index for PrintRecord.
        For i As Integer = 0 To CInt(count) - 1
            Console.WriteLine("GetAContact({0}): {1}", i, crm.GetAContact(i))
            PrintRecord(crm)
        Next

        For Each c In cards
            ' Empty filters do not restrict the search, as the tests show, so each card searches
            ' by the fields it has.
            Console.WriteLine("getcontactsFromQuery {0} {1} {2} {3}: {4}, more than one: {5}", c("firstname"), c("lastname"), c("emailaddress1"), c("company"),
                crm.getcontactsFromQuery(c("firstname"), c("lastname"), c("emailaddress1"), c("company")),
                crm.is_there_more_than_one_result_from_getcontactsFromQuery())
            ' Each get_Next_ gives "" once its list is empty, and Nothing while it stores the next value.
            While crm.get_Next_IDs_forgetcontactsFromQuery() Is Nothing
                ' The date lists are advanced once per id, as in the tests' Walk, so the Get calls
                ' below read values for the same record.
                crm.get_Next_DateModif_forgetcontactsFromQuery()
                crm.get_Next_DateCreation_forgetcontactsFromQuery()
                Console.WriteLine("  id={0} modified={1} created={2}", crm.Getcontactid(), crm.Getdatemodif(), crm.Getdatecreation())
            End While
        Next

        ' Record 0 is reloaded only to learn its id. It is the record that the last card's values
        ' overwrite.
        crm.GetAContact(0)
        Dim firstId As String = crm.Getcontactid()
        Dim u = cards.Last()
        ' UpdateAContact takes image bytes rather than paths, so each file is read here. An empty
        ' path sends Nothing.
        Dim front As Byte() = If(u("image_front_path") = "", Nothing, File.ReadAllBytes(u("image_front_path")))
        Dim back As Byte() = If(u("image_back_path") = "", Nothing, File.ReadAllBytes(u("image_back_path")))
        Dim picture As Byte() = If(u("image_picture_path") = "", Nothing, File.ReadAllBytes(u("image_picture_path")))
        Console.WriteLine("UpdateAContact {0}: {1}", firstId, crm.UpdateAContact(firstId, u("firstname"), u("lastname"), u("jobtitle"),
            u("address1_line1"), u("address1_line2"), u("address1_line3"), u("address1_city"), u("address1_postalcode"),
            u("address1_stateorprovince"), u("address1_country"), u("telephone1"), u("telephone2"), u("fax"), u("mobilephone"),
            u("emailaddress1"), u("websiteurl"), u("skype"), u("company"), u("notes"),
            u("image_front_filename"), front, u("image_back_filename"), back, u("image_picture_filename"), picture))
        ' Reloads the record by id, so PrintRecord shows the stored values after the update.
        Console.WriteLine("GetAContactFromContactid {0}: {1}", firstId, crm.GetAContactFromContactid(firstId))
        PrintRecord(crm)

        ' The line must begin exactly with "CRMEntity=", and Substring(10) drops those ten
        ' characters. For example, "CRMEntity=Contact" gives "contact".
        Dim entity As String = File.ReadAllLines(args(0)).First(Function(l) l.StartsWith("CRMEntity=")).Substring(10).ToLower()
        ' ";" separates the fields of each metadata line and "," separates option labels, as in
        ' "statuscode;Status Reason;Picklist;;Active,Inactive".
        Console.WriteLine("getMetadata {0}: {1}", entity, crm.getMetadata(entity, ";", ","))
        Dim line As String = crm.get_Next_Coll_metadata()
        ' get_Next_Coll_metadata returns "" once the collection is empty, which ends the loop.
        While line <> ""
            Console.WriteLine("  " & line)
            line = crm.get_Next_Coll_metadata()
        End While
        Console.WriteLine("EntityExists {0}: {1}", entity, crm.EntityExists(entity))
        ' The tests show that an unknown entity gives False without opening a message box.
        Console.WriteLine("EntityExists nosuchentity: {0}", crm.EntityExists("nosuchentity"))
        Return 0
    End Function

End Module
