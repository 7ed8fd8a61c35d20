' Exposes a COM-visible wrapper over a CRM organization service that forwards contact and lead
' operations to CRM2011 helper functions, and keeps connection and result state between calls.
' getCRMService must succeed first: it loads a configuration file, picks the entity kind, and
' fills the late-bound service object that the other operations pass along. Single-record lookups
' fill one record buffer that callers read back field by field through the Get accessors.
' List-producing calls fill internal lists that callers drain from the front with the get_Next
' methods and reset with the clearcoll methods. Most failures are caught, shown in a message box
' and reported as False rather than thrown.
Option Explicit On

Imports Microsoft.Xrm.Sdk
Imports Microsoft.Xrm
Imports Microsoft.Xrm.Tooling.Connector
Imports Microsoft.Xrm.Sdk.Query
Imports Microsoft.Xrm.Sdk.Client
Imports Microsoft.Xrm.Sdk.Metadata
Imports Microsoft.Xrm.Sdk.Metadata.Query
Imports Microsoft.Xrm.Sdk.Messages

Imports System.Web.Services.Protocols
Imports System.Windows.Forms


''' <summary>
''' The three GUIDs give the COM class, interface and events identities; the ClassId, InterfaceId
''' and EventsId constants below repeat them and must stay identical to these attribute arguments.
''' </summary>
<Microsoft.VisualBasic.ComClass("5666E0D4-A47A-11DB-BE87-301556D89593", "5ECA923E-A47A-11DB-AAEB-4B1556D89593", "65544BAE-A47A-11DB-836E-531556D89593")> _
Public Class imp_exp

#Region "COM GUIDs"
    Public Const ClassId As String = "5666E0D4-A47A-11DB-BE87-301556D89593"
    Public Const InterfaceId As String = "5ECA923E-A47A-11DB-AAEB-4B1556D89593"
    Public Const EventsId As String = "65544BAE-A47A-11DB-836E-531556D89593"
#End Region

    ''' <summary>
    ''' getCRMService sets this only when the configured entity is Contact or Lead; for any other
    ''' value it keeps whatever value it already had. It is passed to most CRM2011 calls.
    ''' </summary>
    Dim _Entity As EntityName
    Dim _config As Configuration
    ''' <summary>
    ''' Filled by Helpers.splitLngStr from the lang argument of getCRMService, then handed to
    ''' CRM2011.getCRMService.
    ''' </summary>
    Dim _strFromCi As stringsFromCI

    ''' <summary>
    ''' Record buffer for the current contact or lead. getAContactFromContactid fills it, and the
    ''' get_Next methods overwrite single fields (contactid, datemodif, datecreation). Every Get
    ''' accessor reads from it without calling the service, so each value reflects the last load.
    ''' </summary>
    Private _myEntity As New MyEntity
    Private _attachments_url As String

    Private _myWebClient As New System.Net.WebClient

    ''' <summary>
    ''' Handed to CRM2011.addcontact and returned unchanged by GetcontactidFromAddContact, so it
    ''' holds whatever the latest addcontact call left there.
    ''' </summary>
    Dim _contactidFromAddContact As String

    ''' <summary>
    ''' Id list used by CountContacts and GetAContact: CountContacts passes it to the helper, and
    ''' GetAContact(index) looks up the id at that position. Only clearcoll empties it here.
    ''' </summary>
    Dim _ContactsColl As New System.Collections.Generic.List(Of Guid)

    ''' <summary>
    ''' Three parallel lists filled by getcontactsFromQuery. Entry i of each should describe the
    ''' same record, but each list is drained and cleared by its own method, so callers must advance
    ''' all three equally to keep them aligned.
    ''' </summary>
    Dim _ContactsColl_forgetcontactsFromQuery As New System.Collections.Generic.List(Of Guid)
    Dim _ContactsColl_forgetcontactsFromQueryDateModif As New System.Collections.Generic.List(Of String)
    Dim _ContactsColl_forgetcontactsFromQueryDateCreation As New System.Collections.Generic.List(Of String)

    ''' <summary>
    ''' Holds the metadata entries produced by getMetadata; get_Next_Coll_metadata consumes them
    ''' from the front.
    ''' </summary>
    Dim _Coll_metadata As New System.Collections.Generic.List(Of String)

    Public service As Object

    Public servicemeta As Object

    Private _proxy As Proxy
    ''' <summary>
    ''' Stays Nothing until CRM2011.getCRMService fills it. Because it is typed Object, calls such
    ''' as Execute in EntityExists are bound at run time rather than checked at compile time.
    ''' </summary>
    Private _organizationService As Object

    ''' <summary>
    ''' The accessors from here down to GetpicIMG return fields of _myEntity as they were last
    ''' loaded; none of them contacts the service.
    ''' </summary>
    Public Function Getcontactid() As String
        Return _myEntity.contactid
    End Function
    Public Function Getfirstname() As String
        Return _myEntity.firstname
    End Function
    Public Function Getlastname() As String
        Return _myEntity.lastname
    End Function
    Public Function Getjobtitle() As String
        Return _myEntity.jobtitle
    End Function
    Public Function Getaddress1_line1() As String
        Return _myEntity.address1_line1
    End Function
    Public Function Getaddress1_line2() As String
        Return _myEntity.address1_line2
    End Function
    Public Function Getaddress1_line3() As String
        Return _myEntity.address1_line3
    End Function
    Public Function Getaddress1_city() As String
        Return _myEntity.address1_city
    End Function
    Public Function Getaddress1_postalcode() As String
        Return _myEntity.address1_postalcode
    End Function
    Public Function Getaddress1_stateorprovince() As String
        Return _myEntity.address1_stateorprovince
    End Function
    Public Function Getaddress1_country() As String
        Return _myEntity.address1_country
    End Function
    Public Function Gettelephone1() As String
        Return _myEntity.telephone1
    End Function
    Public Function Gettelephone2() As String
        Return _myEntity.telephone2
    End Function
    Public Function Getfax() As String
        Return _myEntity.fax
    End Function
    Public Function Getmobilephone() As String
        Return _myEntity.mobilephone
    End Function
    Public Function Getemailaddress1() As String
        Return _myEntity.emailaddress1
    End Function
    Public Function Getwebsiteurl() As String
        Return _myEntity.websiteurl
    End Function
    Public Function Getskype() As String
        Return _myEntity.skype
    End Function
    Public Function Getparentcustomer() As String
        Return _myEntity.parentcustomer
    End Function
    Public Function Getnotes() As String
        Return _myEntity.notes
    End Function
    Public Function Getdatemodif() As String
        Return _myEntity.datemodif
    End Function
    Public Function Getdatecreation() As String
        Return _myEntity.datecreation
    End Function
    Public Function GetfrontIMG() As String
        Return _myEntity.frontIMG
    End Function
    Public Function GetbackIMG() As String
        Return _myEntity.backIMG
    End Function
    Public Function GetpicIMG() As String
        Return _myEntity.picIMG
    End Function

    Public Function GetcontactidFromAddContact() As String
        Return _contactidFromAddContact
    End Function

    ''' <summary>
    ''' Creates only the helper objects; no connection exists until getCRMService runs.
    ''' </summary>
    Public Sub New()
        _proxy = New Proxy
        _config = New Configuration
    End Sub

    ''' <summary>
    ''' Connects in three steps: load the configuration file, choose the entity kind, then build the
    ''' service from the parsed language settings. Returns True only when CRM2011.getCRMService
    ''' does; any exception along the way shows a dialog and yields False.
    ''' </summary>
    Public Function getCRMService(ByVal lang As String, ByVal CRMURL As String) As Boolean

        getCRMService = False

        Try

            ' CRMURL is treated as a local configuration file path, not a web address. A missing
            ' file raises here and ends in the Catch block with a dialog.
            If System.IO.File.Exists(CRMURL) = False Then
                Throw New System.Exception("Unable to read " & CRMURL)
            End If

            _config.Init(CRMURL)

            ' The comparison is case-insensitive through ToUpper, so "contact", "CONTACT" and
            ' "Contact" all select EntityName.Contact. A null SelectedEntity would throw and be
            ' reported by the Catch block.
            If _config.SelectedEntity.ToUpper = "Contact".ToUpper Then
                _Entity = EntityName.Contact
            ElseIf _config.SelectedEntity.ToUpper = "Lead".ToUpper Then
                _Entity = EntityName.Lead
            End If

            ' Starts False and is passed to splitLngStr and then to CRM2011.getCRMService, which
            ' decides between Windows login and the credentials carried in _strFromCi.
            Dim UseWindowsLogin As Boolean = False

            _strFromCi = Helpers.splitLngStr(lang, UseWindowsLogin)

            getCRMService = CRM2011.getCRMService(_organizationService,
                                                  UseWindowsLogin,
                                                  _strFromCi)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getCRMService)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            getCRMService = False
        End Try

    End Function

#Region "Tools"

    ''' <summary>
    ''' Checks an entity by asking the service for its metadata with only the Entity filter, so no
    ''' attribute data is fetched. A request that returns without an exception means the entity
    ''' exists; every failure path returns False.
    ''' </summary>
    Public Function EntityExists(ByVal param_EntityName As String) As Boolean
        EntityExists = False
        Try
            Dim myRequest As New RetrieveEntityRequest()
            myRequest.EntityFilters = EntityFilters.Entity
            myRequest.LogicalName = param_EntityName

            _organizationService.Execute(myRequest)

            EntityExists = True
        Catch ex As System.ServiceModel.FaultException(Of OrganizationServiceFault)
            ' The service reports a missing entity as a fault with this code: a plain "no" with no
            ' dialog. Any other fault also returns False, but shows its message first.
            If ex.Detail.ErrorCode <> &H80040217 Then
                MessageBox.Show(ex.Message, "Cardiris (EntityExists)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            EntityExists = False
        Catch ex As SoapException
            ' SOAP faults carry the code only as detail text, so the check is a case-insensitive
            ' substring match on the same code that the fault branch above compares numerically.
            If ex.Detail.InnerText.ToUpper.Contains("0x80040217".ToUpper) Then
                EntityExists = False
            Else
                MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (EntityExists)", MessageBoxButtons.OK, MessageBoxIcon.Error)
                EntityExists = False
            End If
        Catch ex As Exception
            ' Also covers the case where no service has been created yet: a late-bound call on
            ' Nothing throws here and is shown in a dialog.
            MessageBox.Show(ex.Message, "Cardiris (EntityExists)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            EntityExists = False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Positional lookup into the ids gathered by CountContacts; the error handling lives in
    ''' _GetAContactAt.
    ''' </summary>
    Public Function GetAContact(ByVal index As Integer) As Boolean
        GetAContact = _GetAContactAt(index)
    End Function

    ''' <summary>
    ''' Loads a record by its id string straight into _myEntity. Unlike GetAContact it has no
    ''' handler of its own, so any exception from the helper reaches the caller.
    ''' </summary>
    Public Function GetAContactFromContactid(ByVal contactidparam As String) As Boolean
        GetAContactFromContactid = CRM2011.getAContactFromContactid(_Entity,
                                                                    _organizationService,
                                                                    _config,
                                                                    _myEntity,
                                                                    contactidparam)
    End Function

    ''' <summary>
    ''' Returns False without a dialog when no service exists yet. On success the entries are added
    ''' to _Coll_metadata and read back with get_Next_Coll_metadata; delimiter and
    ''' picklist_delimiter are passed through to shape each entry.
    ''' </summary>
    Public Function getMetadata(ByVal param_EntityName As String, ByVal delimiter As String, ByVal picklist_delimiter As String) As Boolean
        getMetadata = False
        Try

            If _organizationService Is Nothing Then
                getMetadata = False
                Exit Function
            End If


            getMetadata = CRM2011.getMetadata(_organizationService,
                                              _Coll_metadata,
                                              param_EntityName,
                                              delimiter,
                                              picklist_delimiter)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getMetadata)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            getMetadata = False
        End Try

    End Function

    ''' <summary>
    ''' Creates a record of the configured entity kind. Images arrive as file name and file path
    ''' pairs, unlike UpdateAContact, which takes byte objects. The new id is then read through
    ''' GetcontactidFromAddContact.
    ''' </summary>
    Public Function addcontact(ByVal param_firstname As String,
                               ByVal param_lastname As String,
                               ByVal param_jobtitle As String,
                               ByVal param_address1_line1 As String,
                               ByVal param_address1_line2 As String,
                               ByVal param_address1_line3 As String,
                               ByVal param_address1_city As String,
                               ByVal param_address1_postalcode As String,
                               ByVal param_address1_stateorprovince As String,
                               ByVal param_address1_country As String,
                               ByVal param_telephone1 As String,
                               ByVal param_telephone2 As String,
                               ByVal param_fax As String,
                               ByVal param_mobilephone As String,
                               ByVal param_emailaddress1 As String,
                               ByVal param_websiteurl As String,
                               ByVal param_skype As String,
                               ByVal param_company As String,
                               ByVal param_notes As String,
                               ByVal param_image_front_filename As String,
                               ByVal param_image_front_path As String,
                               ByVal param_image_back_filename As String,
                               ByVal param_image_back_path As String,
                               ByVal param_image_picture_filename As String,
                               ByVal param_image_picture_path As String) As Boolean

        addcontact = CRM2011.addcontact(_organizationService,
                                     _config,
                                     _Entity,
                                     _contactidFromAddContact,
                                     param_firstname,
                                     param_lastname,
                                     param_jobtitle,
                                     param_address1_line1,
                                     param_address1_line2,
                                     param_address1_line3,
                                     param_address1_city,
                                     param_address1_postalcode,
                                     param_address1_stateorprovince,
                                     param_address1_country,
                                     param_telephone1,
                                     param_telephone2,
                                     param_fax,
                                     param_mobilephone,
                                     param_emailaddress1,
                                     param_websiteurl,
                                     param_skype,
                                     param_company,
                                     param_notes,
                                     param_image_front_filename,
                                     param_image_front_path,
                                     param_image_back_filename,
                                     param_image_back_path,
                                     param_image_picture_filename,
                                     param_image_picture_path)

    End Function

    ''' <summary>
    ''' notetxt and skype_param are ByRef outputs, filled by the helper for the record with the
    ''' given Guid.
    ''' </summary>
    Public Function getnotes(ByVal contactid As Guid,
                             ByRef notetxt As String,
                             ByRef skype_param As String) As Boolean
        getnotes = CRM2011.getnotes(_organizationService, contactid, notetxt, skype_param)
    End Function

    ''' <summary>
    ''' The three image arguments are ByRef outputs filled by the helper for the front, back and
    ''' picture images of the given record.
    ''' </summary>
    Public Function getimages(ByVal contactid As Guid,
                             ByRef frontIMGparam As String,
                             ByRef backIMGparam As String,
                             ByRef picIMGparam As String) As Boolean
        getimages = CRM2011.getimages(_organizationService, contactid, frontIMGparam, backIMGparam, picIMGparam)
    End Function

    ''' <summary>
    ''' Attaches a text note with the given subject to the record identified by contactGuid, using
    ''' _Entity to know which kind of record it is.
    ''' </summary>
    Public Function setnotes(ByVal notes As String,
                             ByVal subject As String,
                             ByVal contactGuid As Guid) As Boolean

        setnotes = CRM2011.setnotes(_organizationService,
                                    _Entity,
                                    notes,
                                    subject,
                                    contactGuid)
    End Function

    ''' <summary>
    ''' Same as sendimage except that the image content comes from an in-memory byte array instead
    ''' of a file path.
    ''' </summary>
    Public Function sendimageAsBytes(ByVal notes As String,
                             ByVal subject As String,
                             ByVal bytes() As Byte,
                             ByVal filename As String,
                             ByVal contactGuid As Guid) As Boolean

        sendimageAsBytes = CRM2011.sendimageAsBytes(_organizationService,
                                                    _Entity,
                                                    notes,
                                                    subject,
                                                    bytes,
                                                    filename,
                                                    contactGuid)
    End Function

    ''' <summary>
    ''' Attaches an image read from path, stored under filename with the given note text and
    ''' subject, to the record identified by contactGuid.
    ''' </summary>
    Public Function sendimage(ByVal notes As String,
                              ByVal subject As String,
                              ByVal path As String,
                              ByVal filename As String,
                              ByVal contactGuid As Guid) As Boolean

        sendimage = CRM2011.sendimage(_organizationService,
                                      _Entity,
                                      notes,
                                      subject,
                                      path,
                                      filename,
                                      contactGuid)
    End Function

    ''' <summary>
    ''' Passes _ContactsColl to the helper, which gathers the record ids that GetAContact later
    ''' indexes. The returned Long is the count the helper reports; valid indexes for GetAContact
    ''' run from 0 to that count minus 1 when the list was empty beforehand.
    ''' </summary>
    Public Function CountContacts() As Long
        CountContacts = CRM2011.countContacts(_organizationService,
                                    _config,
                                    _Entity,
                                    _ContactsColl)
    End Function

    ''' <summary>
    ''' Updates the record whose id is given as a string. Images are passed as untyped byte objects
    ''' together with their file names, unlike addcontact, which reads images from file paths.
    ''' </summary>
    Public Function UpdateAContact(ByVal contactidparam As String,
                         ByVal param_firstname As String,
                         ByVal param_lastname As String,
                         ByVal param_jobtitle As String,
                         ByVal param_address1_line1 As String,
                         ByVal param_address1_line2 As String,
                         ByVal param_address1_line3 As String,
                         ByVal param_address1_city As String,
                         ByVal param_address1_postalcode As String,
                         ByVal param_address1_stateorprovince As String,
                         ByVal param_address1_country As String,
                         ByVal param_telephone1 As String,
                         ByVal param_telephone2 As String,
                         ByVal param_fax As String,
                         ByVal param_mobilephone As String,
                         ByVal param_emailaddress1 As String,
                         ByVal param_websiteurl As String,
                         ByVal param_skype As String,
                         ByVal param_company As String,
                         ByVal param_notes As String,
                         ByVal param_image_front_filename As String,
                         ByVal param_image_front_bytes As Object,
                         ByVal param_image_back_filename As String,
                         ByVal param_image_back_bytes As Object,
                         ByVal param_image_picture_filename As String,
                         ByVal param_image_picture_bytes As Object) As Boolean
        UpdateAContact = CRM2011.updateAContact(_organizationService,
                                    _config,
                                    _Entity,
                                    contactidparam,
                                    param_firstname,
                                    param_lastname,
                                    param_jobtitle,
                                    param_address1_line1,
                                    param_address1_line2,
                                    param_address1_line3,
                                    param_address1_city,
                                    param_address1_postalcode,
                                    param_address1_stateorprovince,
                                    param_address1_country,
                                    param_telephone1,
                                    param_telephone2,
                                    param_fax,
                                    param_mobilephone,
                                    param_emailaddress1,
                                    param_websiteurl,
                                    param_skype,
                                    param_company,
                                    param_notes,
                                    param_image_front_filename,
                                    param_image_front_bytes,
                                    param_image_back_filename,
                                    param_image_back_bytes,
                                    param_image_picture_filename,
                                    param_image_picture_bytes)
    End Function

    ''' <summary>
    ''' Search by name, email and company. Results land in the three parallel lists: ids,
    ''' modification dates and creation dates. They are then drained with the get_Next methods and
    ''' tested with is_there_more_than_one_result_from_getcontactsFromQuery.
    ''' </summary>
    Public Function getcontactsFromQuery(ByVal param_firstname As String,
                                         ByVal param_lastname As String,
                                         ByVal param_emailaddress1 As String,
                                         ByVal param_company As String) As Boolean
        getcontactsFromQuery = CRM2011.getcontactsFromQuery(_organizationService,
                                    _config,
                                    _Entity,
                                    _ContactsColl_forgetcontactsFromQuery,
                                    _ContactsColl_forgetcontactsFromQueryDateModif,
                                    _ContactsColl_forgetcontactsFromQueryDateCreation,
                                    param_firstname,
                                    param_lastname,
                                    param_emailaddress1,
                                    param_company)
    End Function

    ''' <summary>
    ''' Converts the Guid at the given position to its string form and loads that record into
    ''' _myEntity. Example: after CountContacts gathers 3 ids, index 2 loads the last one, while
    ''' index 3 throws ArgumentOutOfRangeException, which the generic handler shows in a dialog
    ''' before returning False.
    ''' </summary>
    Private Function _GetAContactAt(ByVal index As Integer) As Boolean
        _GetAContactAt = False
        Try
            _GetAContactAt = CRM2011.getAContactFromContactid(_Entity,
                                                             _organizationService,
                                                             _config,
                                                             _myEntity,
                                                             _ContactsColl.Item(index).ToString)
        Catch ex As SoapException
            MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (GetAContact)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            _GetAContactAt = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (GetAContact)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            _GetAContactAt = False
        End Try
    End Function

#Region "NON CRM Functions"

    ''' <summary>
    ''' Appends one line to log: the text followed by " is nothing" when obj is Nothing, otherwise
    ''' the text alone. Only obj's nullness matters, never its value.
    ''' </summary>
    Private Sub logging(ByRef log As String, ByVal str As String, ByVal obj As Object)
        If obj Is Nothing Then
            log &= str & " is nothing" & vbCrLf
        Else
            log &= str & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Path.GetTempFileName creates a zero-byte file with a unique name in the temp folder and
    ''' returns its full path, so the file already exists when the caller gets the name.
    ''' </summary>
    Public Function GetTempFileName() As String
        Return System.IO.Path.GetTempFileName()
    End Function

    ''' <summary>
    ''' Empties only _ContactsColl; the query lists and the metadata list have their own clearing
    ''' methods.
    ''' </summary>
    Public Function clearcoll() As Boolean
        clearcoll = False
        Try

            _ContactsColl.Clear()
            clearcoll = True
        Catch ex As SoapException
            MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (clearcoll)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (clearcoll)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll = False
        End Try
    End Function

    ''' <summary>
    ''' True only while two or more ids remain. Each get_Next_IDs_forgetcontactsFromQuery call
    ''' removes one, so with 3 results this is True before the first call, still True after it, and
    ''' False after the second.
    ''' </summary>
    Public Function is_there_more_than_one_result_from_getcontactsFromQuery() As Boolean
        is_there_more_than_one_result_from_getcontactsFromQuery = (_ContactsColl_forgetcontactsFromQuery.Count > 1)
    End Function

    ''' <summary>
    ''' No As clause, so the function returns Object. An empty list gives "". Otherwise the front id
    ''' is copied into _myEntity.contactid, where Getcontactid can read it, and then removed from
    ''' the list.
    ''' </summary>
    Public Function get_Next_IDs_forgetcontactsFromQuery()

        If _ContactsColl_forgetcontactsFromQuery.Count < 1 Then
            get_Next_IDs_forgetcontactsFromQuery = ""
            Exit Function
        End If

        ' Items are consumed from the front, so ids come out in the order the query produced them.
        ' For example, [A, B] sets contactid to A and leaves [B].
        Dim nextId = _ContactsColl_forgetcontactsFromQuery.Item(0)

        _myEntity.contactid = nextId.ToString

        _ContactsColl_forgetcontactsFromQuery.RemoveAt(0)

    End Function

    ''' <summary>
    ''' Same front-of-list pattern as the id list, but it writes into _myEntity.datemodif. It must
    ''' be called once per id to keep the dates matched with their records.
    ''' </summary>
    Public Function get_Next_DateModif_forgetcontactsFromQuery()

        If _ContactsColl_forgetcontactsFromQueryDateModif.Count < 1 Then
            get_Next_DateModif_forgetcontactsFromQuery = ""
            Exit Function
        End If

        Dim nextDateModif = _ContactsColl_forgetcontactsFromQueryDateModif.Item(0)

        _myEntity.datemodif = nextDateModif

        _ContactsColl_forgetcontactsFromQueryDateModif.RemoveAt(0)

    End Function

    ''' <summary>
    ''' Returns and removes the first metadata entry, or "" when none remain. An entry that is
    ''' itself an empty string cannot be told apart from an empty list.
    ''' </summary>
    Public Function get_Next_Coll_metadata() As String
        get_Next_Coll_metadata = ""

        If _Coll_metadata.Count < 1 Then
            Exit Function
        End If

        Dim nextItem = _Coll_metadata.Item(0)
        _Coll_metadata.RemoveAt(0)

        Return nextItem

    End Function


    ''' <summary>
    ''' Front-of-list pattern again, writing into _myEntity.datecreation. It advances independently
    ''' of the id and modification-date lists.
    ''' </summary>
    Public Function get_Next_DateCreation_forgetcontactsFromQuery()

        If _ContactsColl_forgetcontactsFromQueryDateCreation.Count < 1 Then
            get_Next_DateCreation_forgetcontactsFromQuery = ""
            Exit Function
        End If

        Dim nextDateCreation = _ContactsColl_forgetcontactsFromQueryDateCreation.Item(0)

        _myEntity.datecreation = nextDateCreation

        _ContactsColl_forgetcontactsFromQueryDateCreation.RemoveAt(0)

    End Function

    ''' <summary>
    ''' Removes items from the front until the list is empty, which leaves the same end state as
    ''' Clear. The two date lists are not touched, so callers that reset a search must also clear
    ''' them to keep the three lists aligned.
    ''' </summary>
    Public Function clearcoll_forgetcontactsFromQuery() As Boolean
        clearcoll_forgetcontactsFromQuery = False
        Try

            While (_ContactsColl_forgetcontactsFromQuery.Count > 0)
                _ContactsColl_forgetcontactsFromQuery.RemoveAt(0)
            End While
            clearcoll_forgetcontactsFromQuery = True
        Catch ex As SoapException
            MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (clearcoll_forgetcontactsFromQuery)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_forgetcontactsFromQuery = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (clearcoll_forgetcontactsFromQuery)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_forgetcontactsFromQuery = False
        End Try
    End Function

    ''' <summary>
    ''' Clears only the modification-date list; the id and creation-date lists need their own calls.
    ''' </summary>
    Public Function clearcoll_forgetcontactsFromQueryDateModif() As Boolean
        clearcoll_forgetcontactsFromQueryDateModif = False
        Try

            While (_ContactsColl_forgetcontactsFromQueryDateModif.Count > 0)
                _ContactsColl_forgetcontactsFromQueryDateModif.RemoveAt(0)
            End While
            clearcoll_forgetcontactsFromQueryDateModif = True
        Catch ex As SoapException
            MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (clearcoll_forgetcontactsFromQueryDateModif)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_forgetcontactsFromQueryDateModif = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (clearcoll_forgetcontactsFromQueryDateModif)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_forgetcontactsFromQueryDateModif = False
        End Try
    End Function

    ''' <summary>
    ''' Empties the metadata list, for example before a new getMetadata call, so earlier entries do
    ''' not mix with the new ones.
    ''' </summary>
    Public Function clearcoll_Coll_metadata() As Boolean
        clearcoll_Coll_metadata = False
        Try

            While (_Coll_metadata.Count > 0)
                _Coll_metadata.RemoveAt(0)
            End While
            clearcoll_Coll_metadata = True
        Catch ex As SoapException
            MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (clearcoll_Coll_metadata)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_Coll_metadata = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (clearcoll_Coll_metadata)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_Coll_metadata = False
        End Try
    End Function

    ''' <summary>
    ''' Clears only the creation-date list, the last of the three parallel lists filled by
    ''' getcontactsFromQuery.
    ''' </summary>
    Public Function clearcoll_forgetcontactsFromQueryDateCreation() As Boolean
        clearcoll_forgetcontactsFromQueryDateCreation = False
        Try

            While (_ContactsColl_forgetcontactsFromQueryDateCreation.Count > 0)
                _ContactsColl_forgetcontactsFromQueryDateCreation.RemoveAt(0)
            End While
            clearcoll_forgetcontactsFromQueryDateCreation = True
        Catch ex As SoapException
            MessageBox.Show(ex.Message & vbCrLf & ex.Detail.InnerText, "Cardiris (clearcoll_forgetcontactsFromQueryDateCreation)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_forgetcontactsFromQueryDateCreation = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (clearcoll_forgetcontactsFromQueryDateCreation)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            clearcoll_forgetcontactsFromQueryDateCreation = False
        End Try
    End Function

#End Region

End Class
