' Connects to a CRM organization service through CrmServiceClient and moves contact and lead
' records between that service and the caller. It reads a record together with its notes and
' images, creates or updates one, lists matching record ids, and describes an entity's attributes.
' Field names come from the Configuration mapping instead of fixed names, and each string passes
' through _limitToMaxLen before it is written. Notes and images are annotation records tied to the
' contact or lead through objectid: a note whose subject equals _skype holds a separate value, and
' images are told apart by three fixed file names. A caller first gets a client from getCRMService
' and then passes it to the other methods, which mostly catch their own exceptions, show them in a
' message box and return False.
Imports System.IO
Imports System.Web.Services
Imports Microsoft.Xrm.Tooling.Connector
Imports Microsoft.Xrm.Sdk
Imports Microsoft.Xrm.Sdk.Query
Imports CRMCARDIRIS

''' <summary>
''' Has only shared members, so no instance is ever needed. State carried between calls lives in
''' LoginForm1's shared members and in the ByRef arguments the methods fill.
''' </summary>
Public Class CRM2011
    ''' <summary>
    ''' Exact subject text that marks the one note holding the separate value read into
    ''' MyEntity.skype. getnotes, _removeSkype, addcontact and updateAContact all compare against or
    ''' write this string, so changing it makes notes saved under the old text invisible to them.
    ''' </summary>
    Private Shared _skype As String = "Skype"

    ''' <summary>
    ''' Shows LoginForm1 modally and reports whether the user cancelled. userCancel is copied from
    ''' the form before Dispose releases it, and strs is handed to the form's constructor. The
    ''' settings that _getOrgSrv reads are LoginForm1's shared members, not members of this
    ''' instance.
    ''' </summary>
    Public Shared Sub showLoginForm(ByRef userCancel As Boolean, ByVal strs As stringsFromCI)
        Dim loginForm As LoginForm1 = New LoginForm1(strs)
        loginForm.ShowDialog()
        userCancel = loginForm.userCancel
        loginForm.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a client from LoginForm1's shared connection settings and checks that it is ready. It
    ''' returns True only for a ready client. Construction errors and a not-ready client both end in
    ''' the same catch, and showErrMsg decides whether the user sees the reason.
    ''' </summary>
    Private Shared Function _getOrgSrv(ByRef orgSrv As CrmServiceClient, ByVal showErrMsg As Boolean) As Boolean

        Try

            ' When conType matches none of the four cases, orgSrv keeps whatever value it had on
            ' entry. If that value is Nothing, the IsReady test below raises and the method
            ' returns False.
            Select Case (LoginForm1.conType)

                Case ConnectionType.Online365
                    ' Setting ServicePointManager.SecurityProtocol changes the TLS setting for the
                    ' whole process, not just this client. It is set before the client is built,
                    ' so the first connection already uses TLS 1.2, and it stays in force for
                    ' later connections.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    orgSrv = New CrmServiceClient("AuthType=Office365;Url=" & LoginForm1.server & "; Username=" & LoginForm1.username & "; Password=" & LoginForm1.password & ";")
                    Exit Select

                Case ConnectionType.OnPremises
                    orgSrv = New CrmServiceClient("AuthType=AD;Url=" & LoginForm1.server & "; Domain=" & LoginForm1.domain & "; Username=" & LoginForm1.username & " ; Password=" & LoginForm1.password & ";")
                    Exit Select

                Case ConnectionType.OnPremisesWin
                    ' This AD variant sends only the URL, with no domain, user name or password,
                    ' unlike the OnPremises case above.
                    orgSrv = New CrmServiceClient("AuthType=AD;Url=" & LoginForm1.server & ";")
                    Exit Select

                Case ConnectionType.OnPremisesIFD
                    orgSrv = New CrmServiceClient("AuthType=IFD;Url=" & LoginForm1.server & "; Username=" & LoginForm1.username & "; Password=" & LoginForm1.password & ";")
                    Exit Select

            End Select

            'Test the connection
            If (orgSrv.IsReady) Then
                Return True
            Else
                ' Turns a not-ready client into an exception that carries LastCrmError as its
                ' message. That lets the catch below report a failed login the same way as a
                ' failed construction.
                Throw New Exception(orgSrv.LastCrmError)
            End If

        Catch err As Exception
            ' getCRMService passes False on its first, silent attempt and True on each attempt
            ' that follows the login form.
            If (showErrMsg) Then

                MessageBox.Show(err.Message, "Cardiris", _
                        MessageBoxButtons.OK, MessageBoxIcon.[Error])

            End If
            ' orgSrv may still point at the not-ready client here. Callers must go by the returned
            ' Boolean, not by whether orgSrv is Nothing.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True with a ready client in orgSrv, or False if the user cancels the login form.
    ''' With forcedisplayLogForm False, a first attempt reuses the current settings silently. For
    ''' example, if the settings already work, no form appears and one call returns True. If they
    ''' fail, or the flag is True, the form is shown and the connection retried, with errors
    ''' displayed, until it succeeds or the user cancels.
    ''' </summary>
    Public Shared Function getCRMService(ByRef orgSrv As CrmServiceClient, ByVal forcedisplayLogForm As Boolean, ByVal strs As stringsFromCI) As Boolean
        Dim userCancel As Boolean
        Dim ret As Boolean = False

        If (Not forcedisplayLogForm) Then
            ret = _getOrgSrv(orgSrv, False)
        End If

        ' Each pass shows the form again, so the user can correct the settings after seeing the
        ' error from the previous attempt.
        While (Not ret)
            showLoginForm(userCancel, strs)
            ' Leaving on cancel returns False, and orgSrv may still hold the last client that
            ' failed.
            If (userCancel) Then
                Exit While
            End If
            ret = _getOrgSrv(orgSrv, True)
        End While
        Return ret
    End Function

    ''' <summary>
    ''' Fills a new MyEntity from the contact or lead with id contactidparam, using the configured
    ''' field names, and then adds the images and notes attached to it. It returns False after
    ''' showing a message if any step fails. In that case myEntity holds whatever was set before the
    ''' failure.
    ''' </summary>
    Public Shared Function getAContactFromContactid(entityParam As EntityName, orgSrv As CrmServiceClient, config As Configuration, ByRef myEntity As MyEntity, contactidparam As String) As Boolean
        Dim ret As Boolean = False
        Dim myNotes As String = ""
        Dim frontIMGparam As String = ""
        Dim backIMGparam As String = ""
        Dim picIMGparam As String = ""
        ' Replaces the caller's object, so contactid is set even when a later step fails. Fields
        ' that are never assigned keep MyEntity's own defaults.
        myEntity = New MyEntity()
        myEntity.contactid = contactidparam

        Try

            If (entityParam = EntityName.Contact) Then
                ' The logical name is the enum member name; it is lowercased at the Retrieve call,
                ' so Contact becomes "contact".
                Dim entityLogicalName As String = EntityName.Contact.ToString()
                ' Only the mapped columns are requested. A column that has no value on the record
                ' is absent from Attributes, and _setField then leaves the matching MyEntity field
                ' untouched.
                Dim cols As Query.ColumnSet = New Query.ColumnSet(New String() {
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.FirstName),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.LastName),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Title),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine1),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine2),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine3),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.City),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ZipCode),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.State),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Country),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Phone),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.SecondPhone),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Fax),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Mobile),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Email),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Website),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ModifiedOn),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.CreatedOn),
                    config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ParentCustomerID)})

                ' New Guid raises FormatException on a malformed id, and Retrieve fails when no
                ' record has that id. Either case ends in the generic catch with a message.
                Dim orgContact As Microsoft.Xrm.Sdk.Entity = orgSrv.Retrieve(entityLogicalName.ToLower(), New Guid(contactidparam), cols)

                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.FirstName), orgContact.Attributes, myEntity.firstname)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.LastName), orgContact.Attributes, myEntity.lastname)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Title), orgContact.Attributes, myEntity.jobtitle)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine1), orgContact.Attributes, myEntity.address1_line1)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine2), orgContact.Attributes, myEntity.address1_line2)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine3), orgContact.Attributes, myEntity.address1_line3)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.City), orgContact.Attributes, myEntity.address1_city)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ZipCode), orgContact.Attributes, myEntity.address1_postalcode)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.State), orgContact.Attributes, myEntity.address1_stateorprovince)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Country), orgContact.Attributes, myEntity.address1_country)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Phone), orgContact.Attributes, myEntity.telephone1)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.SecondPhone), orgContact.Attributes, myEntity.telephone2)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Fax), orgContact.Attributes, myEntity.fax)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Mobile), orgContact.Attributes, myEntity.mobilephone)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Email), orgContact.Attributes, myEntity.emailaddress1)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Website), orgContact.Attributes, myEntity.websiteurl)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ModifiedOn), orgContact.Attributes, myEntity.datemodif)
                _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.CreatedOn), orgContact.Attributes, myEntity.datecreation)

                ' The parent-customer column is handled on its own. A lookup arrives as an
                ' EntityReference, which CStr inside _setField cannot convert. Its Name is used
                ' instead, and it is filled only if the service supplies it.
                If (orgContact.Attributes.ContainsKey(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ParentCustomerID))) Then

                    If (TypeOf (orgContact.Attributes(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ParentCustomerID))) Is EntityReference) Then
                        Dim entRef As EntityReference = CType(orgContact.Attributes(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ParentCustomerID)), EntityReference)
                        myEntity.parentcustomer = entRef.Name
                    Else
                        ' A non-reference value, for example a plain string column mapped here,
                        ' goes through _setField as usual.
                        _setField(config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ParentCustomerID), orgContact.Attributes, myEntity.parentcustomer)
                    End If
                End If

            ElseIf (entityParam = EntityName.Lead) Then

                ' A lead has no parent-customer lookup, so its mapped Company text column is read
                ' into myEntity.parentcustomer instead. An entityParam other than Contact or Lead
                ' skips both branches but still loads images and notes.
                Dim entityLogicalName As String = EntityName.Lead.ToString()
                Dim cols As Query.ColumnSet = New Query.ColumnSet(New String() {
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.FirstName),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.LastName),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Title),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine1),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine2),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine3),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.City),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.ZipCode),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.State),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Country),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Phone),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.SecondPhone),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Fax),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Mobile),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Email),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Website),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.ModifiedOn),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.CreatedOn),
                    config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Company)
                        })

                Dim orgContact As Microsoft.Xrm.Sdk.Entity = orgSrv.Retrieve(entityLogicalName.ToLower(), New Guid(contactidparam), cols)

                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.FirstName), orgContact.Attributes, myEntity.firstname)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.LastName), orgContact.Attributes, myEntity.lastname)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Title), orgContact.Attributes, myEntity.jobtitle)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine1), orgContact.Attributes, myEntity.address1_line1)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine2), orgContact.Attributes, myEntity.address1_line2)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine3), orgContact.Attributes, myEntity.address1_line3)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.City), orgContact.Attributes, myEntity.address1_city)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.ZipCode), orgContact.Attributes, myEntity.address1_postalcode)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.State), orgContact.Attributes, myEntity.address1_stateorprovince)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Country), orgContact.Attributes, myEntity.address1_country)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Phone), orgContact.Attributes, myEntity.telephone1)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.SecondPhone), orgContact.Attributes, myEntity.telephone2)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Fax), orgContact.Attributes, myEntity.fax)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Mobile), orgContact.Attributes, myEntity.mobilephone)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Email), orgContact.Attributes, myEntity.emailaddress1)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Website), orgContact.Attributes, myEntity.websiteurl)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.ModifiedOn), orgContact.Attributes, myEntity.datemodif)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.CreatedOn), orgContact.Attributes, myEntity.datecreation)
                _setField(config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Company), orgContact.Attributes, myEntity.parentcustomer)
            End If

            ' getimages and getnotes show their own message on failure, so this method simply
            ' returns False without a second message. Fields already copied stay in myEntity.
            If (Not getimages(orgSrv, New Guid(contactidparam), frontIMGparam, backIMGparam, picIMGparam)) Then
                Return False
            End If
            myEntity.frontIMG = frontIMGparam
            myEntity.backIMG = backIMGparam
            myEntity.picIMG = picIMGparam

            ' getnotes writes the _skype note text straight into myEntity.skype by reference and
            ' returns the remaining notes as one string.
            If (Not getnotes(orgSrv, New Guid(contactidparam), myNotes, myEntity.skype)) Then
                Return False
            End If
            myEntity.notes = myNotes

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (GetAContactFromContactid)",
                            MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (GetAContactFromContactid)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Copies one attribute into a string field only when the column is present, so a missing
    ''' column keeps the field's earlier value. DateTime values become the sortable "s" pattern,
    ''' yyyy-MM-ddTHH:mm:ss. Other values go through CStr, which handles primitive values; a type it
    ''' cannot convert raises an exception that reaches the caller's catch.
    ''' </summary>
    Private Shared Sub _setField(fieldName As String, attributes As AttributeCollection, ByRef field As String)
        If (attributes.Contains(fieldName)) Then
            If (TypeOf (attributes(fieldName)) Is DateTime) Then
                Dim dateTemp As DateTime = CType(attributes(fieldName), DateTime)
                field = String.Format("{0:s}", dateTemp)
            Else
                field = CStr(attributes(fieldName))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans the annotations attached to contactid and writes each of the three known image
    ''' documents to a temporary file. Each file's path is returned in the matching ByRef argument.
    ''' An image that is not found leaves its argument as the caller passed it, and
    ''' getAContactFromContactid passes empty strings.
    ''' </summary>
    Public Shared Function getimages(orgSrv As CrmServiceClient, contactid As Guid, ByRef frontIMGparam As String, ByRef backIMGparam As String, ByRef picIMGparam As String) As Boolean
        Dim ret As Boolean = False

        Try

            Dim query_note As Query.QueryExpression = New QueryExpression(EntityName.Annotation.ToString().ToLower())
            query_note.ColumnSet = New ColumnSet("objectid", "isdocument", "filename", "documentbody")
            ' The record id is matched as text with Like against objectid. getnotes, _removeSkype
            ' and _removeImage filter notes the same way.
            query_note.Criteria.AddCondition(New ConditionExpression("objectid", ConditionOperator.Like, contactid.ToString()))
            Dim notes As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_note).Entities

            For Each note As Microsoft.Xrm.Sdk.Entity In notes
                ' Only annotations flagged as documents can be images. Plain text notes are left
                ' to getnotes.
                If (note.Attributes("isdocument")) Then
                    If (note.Attributes("filename") = "Cardiris_Front.jpg") Then
                        ' GetTempFileName creates a new empty file on each call, and
                        ' Helpers.write_file_from_base64 then fills it from documentbody. If two
                        ' notes share a file name, the later one gets a fresh file and its path
                        ' replaces the earlier one. The caller owns these files.
                        frontIMGparam = IO.Path.GetTempFileName()
                        Helpers.write_file_from_base64(note.Attributes("documentbody"), frontIMGparam)

                    ElseIf (note.Attributes("filename") = "Cardiris_Back.jpg") Then
                        backIMGparam = IO.Path.GetTempFileName()
                        Helpers.write_file_from_base64(note.Attributes("documentbody"), backIMGparam)

                    ElseIf (note.Attributes("filename") = "Cardiris_Picture.jpg") Then
                        picIMGparam = IO.Path.GetTempFileName()
                        Helpers.write_file_from_base64(note.Attributes("documentbody"), picIMGparam)
                    End If
                End If
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (getimages)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getimages)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Collects the text notes attached to contactid. The note whose subject equals _skype goes to
    ''' skype_param, and all the other text notes are joined into notetxt. Document annotations are
    ''' skipped, so image notes never appear in the text. The order follows the service's result
    ''' order, because the query sets none.
    ''' </summary>
    Public Shared Function getnotes(orgSrv As CrmServiceClient, contactid As Guid, ByRef notetxt As String, ByRef skype_param As String) As Boolean
        Dim ret As Boolean = False

        Try
            ' Reset first, so a record with no _skype note returns an empty skype_param even if
            ' the caller passed a value in.
            skype_param = ""

            Dim query_note As Query.QueryExpression = New QueryExpression(EntityName.Annotation.ToString().ToLower())
            query_note.ColumnSet = New ColumnSet("subject", "notetext", "isdocument")
            query_note.Criteria.AddCondition(New ConditionExpression("objectid", ConditionOperator.Like, contactid.ToString()))
            Dim notes As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_note).Entities

            ' Cleared only after the query succeeds. The first test below relies on it to tell the
            ' first kept note from later ones.
            notetxt = ""

            For Each note As Microsoft.Xrm.Sdk.Entity In notes
                Dim ssubject As String = ""
                If (note.Attributes.ContainsKey("subject")) Then
                    ssubject = note.Attributes("subject")
                End If

                Dim snotetext As String = ""
                If (note.Attributes.ContainsKey("notetext")) Then
                    snotetext = note.Attributes("notetext")
                End If

                ' Any annotation flagged as a document is skipped here, so its subject and text
                ' never reach either result.
                If (Not note.Attributes("isdocument")) Then

                    ' Later notes are joined after a blank line. For example, notes ("Call","x"),
                    ' then a _skype note ("…","id"), then ("Meet","y") give notetxt "Call" CRLF
                    ' "x" CRLF CRLF "Meet" CRLF "y" and skype_param "id".
                    If (notetxt <> "") Then
                        ' A second _skype note overwrites the first, so only the last one returned
                        ' is kept.
                        If (_skype = ssubject) Then
                            skype_param = snotetext
                        Else
                            notetxt = notetxt & vbCrLf & vbCrLf & ssubject & vbCrLf & snotetext
                        End If
                    Else
                        If (ssubject = _skype) Then
                            skype_param = snotetext
                        Else
                            ' The first kept note starts the text without a leading separator. A
                            ' note saved with an empty subject, as addcontact does, still starts
                            ' with CRLF.
                            notetxt = ssubject & vbCrLf & snotetext
                        End If
                    End If

                End If
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (getnotes)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getnotes)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Creates a contact or lead from the given values and then attaches the _skype note, a free
    ''' note and up to three images. contactidFromAddContact receives the new id once Create
    ''' succeeds. A failure in a later step returns False, but the record created by then stays on
    ''' the service. String parameters tested with Length must not be Nothing, or the call ends in
    ''' the generic catch.
    ''' </summary>
    Public Shared Function addcontact(orgSrv As CrmServiceClient, config As Configuration, entityname As EntityName, ByRef contactidFromAddContact As String,
        param_firstname As String,
        param_lastname As String,
        param_jobtitle As String,
        param_address1_line1 As String,
        param_address1_line2 As String,
        param_address1_line3 As String,
        param_address1_city As String,
        param_address1_postalcode As String,
        param_address1_stateorprovince As String,
        param_address1_country As String,
        param_telephone1 As String,
        param_telephone2 As String,
        param_fax As String,
        param_mobilephone As String,
        param_emailaddress1 As String,
        param_websiteurl As String,
        param_skype As String,
        param_company As String,
        param_notes As String,
        param_image_front_filename As String,
        param_image_front_path As String,
        param_image_back_filename As String,
        param_image_back_path As String,
        param_image_picture_filename As String,
        param_image_picture_path As String) As Boolean

        Dim ret As Boolean = False

        Try
            ' Local copies go to _limitToMaxLen by reference, so the truncated copies are what the
            ' new record receives. _UpdateACompany later gets the untruncated param_ values and
            ' truncates them against the account's own limits.
            Dim firstname = param_firstname
            Dim lastname = param_lastname
            Dim jobtitle = param_jobtitle
            Dim address1_line1 = param_address1_line1
            Dim address1_line2 = param_address1_line2
            Dim address1_line3 = param_address1_line3
            Dim address1_city = param_address1_city
            Dim address1_postalcode = param_address1_postalcode
            Dim address1_stateorprovince = param_address1_stateorprovince
            Dim address1_country = param_address1_country
            Dim telephone1 = param_telephone1
            Dim telephone2 = param_telephone2
            Dim fax = param_fax
            Dim mobilephone = param_mobilephone
            Dim emailaddress1 = param_emailaddress1
            Dim websiteurl = param_websiteurl

            If (entityname = EntityName.Contact) Then
                ' The contact path writes each field in three steps: look up the mapped column,
                ' truncate it to its limit, then set it. A False from _limitToMaxLen returns
                ' before Create, so nothing is written to the service.
                Dim contactentity As New Microsoft.Xrm.Sdk.Entity("contact")

                Dim goodField As String = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.FirstName)
                If (Not _limitToMaxLen(config, firstname, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = firstname

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.LastName)
                If (Not _limitToMaxLen(config, lastname, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = lastname

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Title)
                If (Not _limitToMaxLen(config, jobtitle, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = jobtitle

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine1)
                If (Not _limitToMaxLen(config, address1_line1, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_line1

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine2)
                If (Not _limitToMaxLen(config, address1_line2, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_line2

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine3)
                If (Not _limitToMaxLen(config, address1_line3, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_line3

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.City)
                If (Not _limitToMaxLen(config, address1_city, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_city

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.ZipCode)
                If (Not _limitToMaxLen(config, address1_postalcode, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_postalcode

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.State)
                If (Not _limitToMaxLen(config, address1_stateorprovince, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_stateorprovince

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Country)
                If (Not _limitToMaxLen(config, address1_country, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = address1_country

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Phone)
                If (Not _limitToMaxLen(config, telephone1, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = telephone1

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Fax)
                If (Not _limitToMaxLen(config, fax, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = fax

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.SecondPhone)
                If (Not _limitToMaxLen(config, telephone2, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = telephone2

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Mobile)
                If (Not _limitToMaxLen(config, mobilephone, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = mobilephone

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Email)
                If (Not _limitToMaxLen(config, emailaddress1, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = emailaddress1

                goodField = config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.Website)
                If (Not _limitToMaxLen(config, websiteurl, goodField, EntityName.Contact)) Then
                    Return False
                End If
                contactentity(goodField) = websiteurl

                ' create_company starts False because _getaccount only ever sets it to True. It
                ' must stay False unless an account is created during this call.
                Dim companyIdGuid As Guid
                Dim create_company As Boolean = False
                ' An empty company name skips the account lookup, and the contact gets no
                ' parentcustomerid.
                If (param_company.Length > 0) Then
                    ' The optional flag is left at its default True, so a missing account is
                    ' created under this name.
                    If (Not _getaccount(orgSrv, config, param_company, companyIdGuid, create_company)) Then
                        Return False
                    End If

                    Dim entityRef_company As New EntityReference("account", companyIdGuid)
                    contactentity("parentcustomerid") = entityRef_company
                End If

                ' Create returns the new record's Guid, kept here as text. From this point on, any
                ' failure leaves a created record behind.
                contactidFromAddContact = orgSrv.Create(contactentity).ToString()

                ' Only an account created during this call receives the contact's address, phones,
                ' fax and website, and the new contact as its primary contact. This step needs the
                ' contact id, so it must follow Create. Its Boolean is not checked: a failure
                ' shows its own message and addcontact carries on.
                If (create_company) = True Then
                    _UpdateACompany(orgSrv, config, companyIdGuid, New Guid(contactidFromAddContact),
                    "", _
                    "", _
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
                    param_websiteurl
                    )
                End If

            ElseIf (entityname = EntityName.Lead) Then
                ' The lead path follows the same truncate-then-set steps, but the company name is
                ' stored in the lead's mapped Company text column and no account is looked up or
                ' created.
                Dim contactentity As New Microsoft.Xrm.Sdk.Entity("lead")

                Dim goodField As String = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.FirstName)
                If (Not _limitToMaxLen(config, firstname, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = firstname

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.LastName)
                If (Not _limitToMaxLen(config, lastname, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = lastname

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Title)
                If (Not _limitToMaxLen(config, jobtitle, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = jobtitle

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine1)
                If (Not _limitToMaxLen(config, address1_line1, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_line1

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine2)
                If (Not _limitToMaxLen(config, address1_line2, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_line2

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.AddressLine3)
                If (Not _limitToMaxLen(config, address1_line3, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_line3

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.City)
                If (Not _limitToMaxLen(config, address1_city, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_city

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.ZipCode)
                If (Not _limitToMaxLen(config, address1_postalcode, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_postalcode

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.State)
                If (Not _limitToMaxLen(config, address1_stateorprovince, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_stateorprovince

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Country)
                If (Not _limitToMaxLen(config, address1_country, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = address1_country

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Phone)
                If (Not _limitToMaxLen(config, telephone1, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = telephone1

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Fax)
                If (Not _limitToMaxLen(config, fax, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = fax

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.SecondPhone)
                If (Not _limitToMaxLen(config, telephone2, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = telephone2

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Mobile)
                If (Not _limitToMaxLen(config, mobilephone, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = mobilephone

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Email)
                If (Not _limitToMaxLen(config, emailaddress1, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = emailaddress1

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Website)
                If (Not _limitToMaxLen(config, websiteurl, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = websiteurl

                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Company)
                If (Not _limitToMaxLen(config, param_company, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = param_company

                contactidFromAddContact = orgSrv.Create(contactentity).ToString()
            End If

            ' The _skype value is saved as its own note whose subject is _skype. getnotes later
            ' reads it back into the separate skype value, not into the notes text.
            If (param_skype.Length > 0) Then
                If (Not setnotes(orgSrv, entityname, param_skype, _skype, New Guid(contactidFromAddContact))) Then
                    Return False
                End If
            End If

            ' The free note is saved with an empty subject, so getnotes returns it as an empty
            ' subject line followed by the text.
            If (param_notes.Length > 0) Then
                If (Not setnotes(orgSrv, entityname, param_notes, "", New Guid(contactidFromAddContact))) Then
                    Return False
                End If
            End If

            ' Each image is read from its disk path and stored under the given filename. getimages
            ' and _removeImage find images only by their three fixed file names, so this filename
            ' decides whether the image can be read back or replaced later.
            If (param_image_front_filename.Length > 0) Then
                If (Not sendimage(orgSrv, entityname, "", "", param_image_front_path, param_image_front_filename, New Guid(contactidFromAddContact))) Then
                    Return False
                End If
            End If

            If (param_image_back_filename.Length > 0) Then
                If (Not sendimage(orgSrv, entityname, "", "", param_image_back_path, param_image_back_filename, New Guid(contactidFromAddContact))) Then
                    Return False
                End If
            End If

            If (param_image_picture_filename.Length > 0) Then
                If (Not sendimage(orgSrv, entityname, "", "", param_image_picture_path, param_image_picture_filename, New Guid(contactidFromAddContact))) Then
                    Return False
                End If
            End If

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (addcontact)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (addcontact)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Truncates in_out_Value in place to the max length configured for fieldName on targetEntity.
    ''' For example, with a limit of 5, "Brussels" becomes "Bruss". It returns False only when the
    ''' configured limit cannot be read as a number or truncation fails, and callers then abort
    ''' their write.
    ''' </summary>
    Private Shared Function _limitToMaxLen(config As Configuration, ByRef in_out_Value As String, fieldName As String, targetEntity As EntityName) As Boolean
        Dim ret As Boolean = False
        Dim f_maxlength As Integer

        Try

            ' A Nothing value is left as it is and still counts as success.
            If (in_out_Value IsNot Nothing) Then
                Try
                    ' A field with no MaxLength entry raises KeyNotFoundException, which is
                    ' swallowed, so such values are written at full length. A limit that converts
                    ' to 0 would empty any non-empty value.
                    f_maxlength = Convert.ToInt32(config.Entities(targetEntity).FieldAttribute(fieldName, Entity.AttributeName.MaxLength))
                    If (in_out_Value.Length > f_maxlength) Then
                        ' Remove(n) keeps the first n characters, so a value at or under the limit
                        ' is never touched.
                        in_out_Value = in_out_Value.Remove(f_maxlength)
                    End If
                Catch ex As Collections.Generic.KeyNotFoundException
                End Try

            End If

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris",
                            MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            ' Reached, for example, when the configured MaxLength is not numeric. The message
            ' appears here and the caller then stops.
            MessageBox.Show(ex.Message, "Cardiris", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Finds an account whose name matches accountName and returns its id; when several match, the
    ''' id of the last one returned wins. If none match and create_if_doesnot_exist is True, a new
    ''' account is created with the name cut to its max length, and account_created_here is set
    ''' True. If none match and the flag is False, accountId keeps the value passed in.
    ''' account_created_here is never set back to False here, so callers must start it at False.
    ''' </summary>
    Private Shared Function _getaccount(orgSrv As CrmServiceClient, config As Configuration, accountName As String, ByRef accountId As Guid, ByRef account_created_here As Boolean,
                                         Optional create_if_doesnot_exist As Boolean = True) As Boolean
        Dim ret As Boolean = False
        Dim attributeAccount As AttributeCollection

        Try

            Dim query_exists As Query.QueryExpression = New QueryExpression("account")
            query_exists.ColumnSet = New ColumnSet(config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Name),
                                                   config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.ID))
            ' The name is matched with Like exactly as given, so any wildcard characters in
            ' accountName widen the search.
            query_exists.Criteria.AddCondition(config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Name), ConditionOperator.Like, accountName)
            Dim accounts As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_exists).Entities

            For Each account As Microsoft.Xrm.Sdk.Entity In accounts
                attributeAccount = account.Attributes
                accountId = attributeAccount.Item(config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.ID))
            Next

            If (accounts.Count = 0 And create_if_doesnot_exist) Then
                account_created_here = True
                Dim accountConfig As Microsoft.Xrm.Sdk.Entity = New Microsoft.Xrm.Sdk.Entity("account")
                Dim goodField As String = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Name)

                ' Only the name stored in the new account is truncated. The search above ran with
                ' the full value.
                If (Not _limitToMaxLen(config, accountName, goodField, EntityName.Account)) Then
                    Return False
                End If

                accountConfig(goodField) = accountName
                accountId = CType(orgSrv.Create(accountConfig), Guid)

            End If

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (getaccount)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getaccount)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try
        Return (ret)

    End Function

    ''' <summary>
    ''' Copies the address, phone, fax and website values onto an existing account and makes
    ''' param_prim_contactid its primary contact. Every listed field is overwritten, and an empty
    ''' value replaces what the account held. It returns False after showing a message when the
    ''' account cannot be read or updated.
    ''' </summary>
    Private Shared Function _UpdateACompany(orgSrv As CrmServiceClient, config As Configuration, companyidparam As Guid, param_prim_contactid As Guid,
                                      param_firstname As String,    param_lastname As String,
                                      param_address1_line1 As String,
                                      param_address1_line2 As String,
                                      param_address1_line3 As String,
                                      param_address1_city As String,
                                      param_address1_postalcode As String,
                                      param_address1_stateorprovince As String,
                                      param_address1_country As String,
                                      param_telephone1 As String,
                                      param_telephone2 As String,
                                      param_fax As String,
                                      param_websiteurl As String
                                      ) As Boolean
        Dim ret As Boolean = False

        Try

            Dim goodField As String

            Dim accountConfig As Microsoft.Xrm.Sdk.Entity = New Microsoft.Xrm.Sdk.Entity("account")
            Dim colsAccount As Query.ColumnSet = New Query.ColumnSet(config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.ID))
            ' Retrieving the account first fails when no account has that id. The entity it
            ' returns already carries the id that Update needs, and because only the ID column is
            ' fetched, the update sends mainly the fields set below.
            Dim orgAccount As Microsoft.Xrm.Sdk.Entity = orgSrv.Retrieve(accountConfig.LogicalName, companyidparam, colsAccount)

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.AddressLine1)
            If (Not _limitToMaxLen(config, param_address1_line1, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_line1

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.AddressLine2)
            If (Not _limitToMaxLen(config, param_address1_line2, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_line2

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.AddressLine3)
            If (Not _limitToMaxLen(config, param_address1_line3, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_line3

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.City)
            If (Not _limitToMaxLen(config, param_address1_city, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_city

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.ZipCode)
            If (Not _limitToMaxLen(config, param_address1_postalcode, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_postalcode

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.State)
            If (Not _limitToMaxLen(config, param_address1_stateorprovince, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_stateorprovince

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Country)
            If (Not _limitToMaxLen(config, param_address1_country, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_address1_country

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Phone)
            If (Not _limitToMaxLen(config, param_telephone1, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_telephone1

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.SecondPhone)
            If (Not _limitToMaxLen(config, param_telephone2, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_telephone2

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Fax)
            If (Not _limitToMaxLen(config, param_fax, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_fax

            goodField = config.Entities(EntityName.Account).FieldMapping(Entity.FieldName.Website)
            If (Not _limitToMaxLen(config, param_websiteurl, goodField, EntityName.Account)) Then
                Return False
            End If
            orgAccount(goodField) = param_websiteurl

            ' Reference to primary contact.
            Dim refPrimContact As EntityReference = New EntityReference("contact", param_prim_contactid)
            orgAccount("primarycontactid") = refPrimContact

            ' One Update call sends all the changed fields together, so either all of them are
            ' saved or the catch reports the failure.
            orgSrv.Update(orgAccount)

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (UpdateACompany)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (UpdateACompany)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Creates one text annotation with the given subject and text, linked to the contact or lead
    ''' contactGuid. Callers pass _skype as subject for the separate value and an empty subject for
    ''' free notes; getnotes and _removeSkype tell them apart by that subject. Any other entityname
    ''' gets no objectid.
    ''' </summary>
    Public Shared Function setnotes(orgSrv As CrmServiceClient, entityname As EntityName, ByVal notes As String, ByVal subject As String, contactGuid As Guid) As Boolean
        Dim ret As Boolean = False

        Try
            Dim noteconfig As Microsoft.Xrm.Sdk.Entity = New Microsoft.Xrm.Sdk.Entity("annotation")
            Dim objectRef As EntityReference

            If (entityname = EntityName.Contact) Then
                objectRef = New EntityReference("contact", contactGuid)
                noteconfig("objectid") = objectRef
            ElseIf (entityname = EntityName.Lead) Then
                objectRef = New EntityReference("lead", contactGuid)
                noteconfig("objectid") = objectRef
            End If

            noteconfig("subject") = subject
            noteconfig("notetext") = notes

            orgSrv.Create(noteconfig)

            ret = True
        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (setnotes)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (setnotes)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Reads the whole image file at path and hands its bytes to sendimageAsBytes, which stores
    ''' them as an annotation named filename. It returns that method's result, or False after its
    ''' own message when reading fails.
    ''' </summary>
    Public Shared Function sendimage(orgSrv As CrmServiceClient, entityName As EntityName, notes As String, subject As String, path As String, filename As String, contactGuid As Guid) As Boolean
        Dim ret As Boolean = False
        Dim fileopenedB As Boolean = False
        Dim imageStream As FileStream

        Try
            imageStream = File.OpenRead(path)
            ' Set only after OpenRead succeeds, so the Close below is skipped when the file could
            ' not be opened and imageStream is still Nothing.
            fileopenedB = True
            ' The buffer has exactly the file's length. A zero-byte file gives an empty array and
            ' so an empty document body. CInt fails for files too large for an Integer, and the
            ' catch then reports it.
            Dim buffer As Byte() = New Byte(CInt(imageStream.Length) - 1) {}
            imageStream.Read(buffer, 0, buffer.Length)
            ret = sendimageAsBytes(orgSrv, entityName, notes, subject, buffer, filename, contactGuid)

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (sendimage)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (sendimage)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        ' The Close runs after the Try, so it is reached on both the success and the failure path.
        If (fileopenedB) Then
            imageStream.Close()
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Stores bytes as a document annotation on the contact or lead contactGuid under filename.
    ''' getimages and _removeImage find these annotations later by that exact file name.
    ''' </summary>
    Public Shared Function sendimageAsBytes(orgSrv As CrmServiceClient, entityName As EntityName, notes As String, subject As String, bytes As Byte(), filename As String, contactGuid As Guid) As Boolean
        Dim ret As Boolean = False

        Try
            ' documentbody is a text column, so the bytes are base64-encoded here. getimages
            ' decodes them back into a file.
            Dim documentBody As String = Convert.ToBase64String(bytes)

            Dim noteconfig As Microsoft.Xrm.Sdk.Entity = New Microsoft.Xrm.Sdk.Entity("annotation")
            Dim objectRef As EntityReference

            If (entityName = EntityName.Contact) Then
                objectRef = New EntityReference("contact", contactGuid)
                noteconfig("objectid") = objectRef
            ElseIf (entityName = EntityName.Lead) Then
                objectRef = New EntityReference("lead", contactGuid)
                noteconfig("objectid") = objectRef
            End If

            noteconfig("subject") = subject
            noteconfig("notetext") = notes
            noteconfig("filename") = filename
            ' The MIME type is fixed to JPEG whatever the file name or content.
            noteconfig("mimetype") = "image/jpeg"
            noteconfig("documentbody") = documentBody

            orgSrv.Create(noteconfig)
            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (sendimageAsBytes)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (sendimageAsBytes)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Returns how many active contacts, or how many leads, the service lists, and fills outColl
    ''' with their ids. It returns -1 on failure, so a failure cannot be mistaken for zero records.
    ''' </summary>
    Public Shared Function countContacts(orgSrv As CrmServiceClient, config As Configuration, entityName As EntityName, ByRef outColl As List(Of Guid)) As Long
        Dim ret As Boolean = False

        ' outColl is replaced even on failure, so the caller never keeps a list from an earlier
        ' call.
        outColl = New List(Of Guid)()

        Try

            If (Not _getcontacts(orgSrv, config, entityName, outColl)) Then
                ret = False
            Else

                ret = True
            End If

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf &
                            soapEx.Detail.InnerText, "Cardiris (CountContacts)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (CountContacts)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        If (ret) Then
            Return outColl.Count
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Overwrites the mapped fields of an existing contact or lead and then replaces its _skype
    ''' note and three images. It adds a free note if one is given. Field changes reach the service
    ''' only in the final Update, but note and image changes are saved one by one before it. An
    ''' early False can therefore leave notes changed and fields unchanged.
    ''' </summary>
    Public Shared Function updateAContact(
            orgSrv As CrmServiceClient, config As Configuration, entityName As EntityName,
                                        contactidparam As String, ByVal param_firstname As String,
                                        param_lastname As String,
                                        param_jobtitle As String,
                                        param_address1_line1 As String,
                                        param_address1_line2 As String,
                                        param_address1_line3 As String,
                                        param_address1_city As String,
                                        param_address1_postalcode As String,
                                        param_address1_stateorprovince As String,
                                        param_address1_country As String,
                                        param_telephone1 As String,
                                        param_telephone2 As String,
                                        param_fax As String,
                                        param_mobilephone As String,
                                        param_emailaddress1 As String,
                                        param_websiteurl As String,
                                        param_skype As String,
                                        param_company As String,
                                        param_notes As String,
                                        param_image_front_filename As String,
                                        param_image_front_bytes As Object,
                                        param_image_back_filename As String,
                                        param_image_back_bytes As Object,
                                        param_image_picture_filename As String,
                                        param_image_picture_bytes As Object
                                        ) As Boolean

        Dim ret As Boolean = False

        Try
            Dim contactentity As New Microsoft.Xrm.Sdk.Entity(entityName.ToString().ToLower())
            Dim colsContact As Query.ColumnSet = New Query.ColumnSet(config.Entities(entityName).FieldMapping(Entity.FieldName.ID))

            ' Retrieve fails if no record has this id. The entity it returns carries the id that
            ' Update needs, and because only the ID column is fetched, the update sends mainly the
            ' fields set below.
            contactentity = orgSrv.Retrieve(contactentity.LogicalName, New Guid(contactidparam), colsContact)

            Dim goodField As String

            ' Each field is set even when the new value is empty, so an empty parameter clears
            ' that field on the record.
            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.FirstName)
            If (Not _limitToMaxLen(config, param_firstname, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_firstname

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.LastName)
            If (Not _limitToMaxLen(config, param_lastname, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_lastname

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Title)
            If (Not _limitToMaxLen(config, param_jobtitle, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_jobtitle

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.AddressLine1)
            If (Not _limitToMaxLen(config, param_address1_line1, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_line1

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.AddressLine2)
            If (Not _limitToMaxLen(config, param_address1_line2, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_line2

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.AddressLine3)
            If (Not _limitToMaxLen(config, param_address1_line3, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_line3

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.City)
            If (Not _limitToMaxLen(config, param_address1_city, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_city

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.ZipCode)
            If (Not _limitToMaxLen(config, param_address1_postalcode, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_postalcode

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.State)
            If (Not _limitToMaxLen(config, param_address1_stateorprovince, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_stateorprovince

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Country)
            If (Not _limitToMaxLen(config, param_address1_country, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_address1_country

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Phone)
            If (Not _limitToMaxLen(config, param_telephone1, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_telephone1

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.SecondPhone)
            If (Not _limitToMaxLen(config, param_telephone2, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_telephone2

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Fax)
            If (Not _limitToMaxLen(config, param_fax, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_fax

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Mobile)
            If (Not _limitToMaxLen(config, param_mobilephone, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_mobilephone

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Email)
            If (Not _limitToMaxLen(config, param_emailaddress1, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_emailaddress1

            goodField = config.Entities(entityName).FieldMapping(Entity.FieldName.Website)
            If (Not _limitToMaxLen(config, param_websiteurl, goodField, entityName)) Then
                Return False
            End If
            contactentity(goodField) = param_websiteurl

            If (entityName = EntityName.Contact) Then

                Dim companyIdGuid As Guid
                Dim create_company As Boolean = False
                ' An empty company name leaves parentcustomerid untouched, so an existing link
                ' stays. A name that is given is looked up, and the account is created if none
                ' matches.
                If (param_company.Length > 0) Then
                    If (Not _getaccount(orgSrv, config, param_company, companyIdGuid, create_company)) Then
                        Return False
                    End If

                    Dim entityRef_company As New EntityReference("account", companyIdGuid)
                    contactentity("parentcustomerid") = entityRef_company
                End If

                ' Only an account created during this call receives the address data and this
                ' contact as its primary contact. Its Boolean is ignored, as in addcontact.
                If (create_company) = True Then
                    _UpdateACompany(orgSrv, config, companyIdGuid, New Guid(contactidparam),
                        "",
                        "",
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
                        param_websiteurl
                        )
                End If
            ElseIf (entityName = EntityName.Lead) Then
                ' Leads keep the company as text in the mapped Company column, truncated like the
                ' other fields.
                goodField = config.Entities(EntityName.Lead).FieldMapping(Entity.FieldName.Company)
                If (Not _limitToMaxLen(config, param_company, goodField, EntityName.Lead)) Then
                    Return False
                End If
                contactentity(goodField) = param_company
            End If

            ' All _skype notes are deleted first, and that call's result is not checked. An empty
            ' param_skype therefore leaves the record with no _skype note, and a non-empty one
            ' leaves exactly one.
            _removeSkype(orgSrv, New Guid(contactidparam))
            If (param_skype.Length > 0) Then
                If (Not setnotes(orgSrv, entityName, param_skype, _skype, New Guid(contactidparam))) Then
                    Return False
                End If
            End If

            ' Plain notes are never removed here, so each call with non-empty param_notes adds one
            ' more note next to the earlier ones.
            If (param_notes.Length > 0) Then
                If (Not setnotes(orgSrv, entityName, param_notes, "", New Guid(contactidparam))) Then
                    Return False
                End If
            End If

            ' Each image is replaced in two steps: the old document with its fixed file name is
            ' deleted, then the new bytes are added under param_image_front_filename. An empty
            ' filename leaves the image removed.
            _removeImage(orgSrv, New Guid(contactidparam), "Cardiris_Front.jpg")
            If (param_image_front_filename.Length > 0) Then
                ' The bytes arrive as Object and are converted to Byte() by late binding, so they
                ' must hold a byte array.
                If (Not sendimageAsBytes(orgSrv, entityName, "", "", param_image_front_bytes, param_image_front_filename, New Guid(contactidparam))) Then
                    Return False
                End If
            End If

            _removeImage(orgSrv, New Guid(contactidparam), "Cardiris_Back.jpg")
            If (param_image_back_filename.Length > 0) Then
                If (Not sendimageAsBytes(orgSrv, entityName, "", "", param_image_back_bytes, param_image_back_filename, New Guid(contactidparam))) Then
                    Return False
                End If
            End If

            _removeImage(orgSrv, New Guid(contactidparam), "Cardiris_Picture.jpg")
            If (param_image_picture_filename.Length > 0) Then
                If (Not sendimageAsBytes(orgSrv, entityName, "", "", param_image_picture_bytes, param_image_picture_filename, New Guid(contactidparam))) Then
                    Return False
                End If
            End If

            ' The field values are saved only here, after every note and image step has succeeded.
            orgSrv.Update(contactentity)

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (UpdateAContact)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (UpdateAContact)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Lists the ids of the records that match every filter given, and fills outCollDateModif and
    ''' outCollDateCreated with their modified and created times in the "s" pattern. The three lists
    ''' grow together, so the same index refers to the same record. They are appended to, not
    ''' cleared, so the caller must pass lists that already exist. An empty filter parameter is left
    ''' out of the query.
    ''' </summary>
    Public Shared Function getcontactsFromQuery(orgSrv As CrmServiceClient, config As Configuration, entityName As EntityName, ByRef outColl As List(Of Guid), ByRef outCollDateModif As List(Of String), ByRef outCollDateCreated As List(Of String), param_firstname As String, param_lastname As String, param_emailaddress1 As String, param_company As String) As Boolean
        Dim ret As Boolean = False
        ' Required only as a ByRef argument to _getaccount. Creation is switched off for that
        ' call, so it never becomes True.
        Dim create_company As Boolean

        Try
            Dim query_one_con As QueryExpression = New QueryExpression(entityName.ToString().ToLower())
            query_one_con.ColumnSet = New Query.ColumnSet(config.Entities(entityName).FieldMapping(Entity.FieldName.ID),
                                                          config.Entities(entityName).FieldMapping(Entity.FieldName.ModifiedOn),
                                                          config.Entities(entityName).FieldMapping(Entity.FieldName.CreatedOn))

            If (entityName = EntityName.Contact) Then
                ' Contacts are limited to a status code of "1", matched as text with Like. Leads
                ' get an always-true "ID is not null" condition, so only the optional filters
                ' below narrow them.
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.StatusCode), ConditionOperator.Like, "1"))

            Else
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.ID), ConditionOperator.NotNull))
            End If

            ' Conditions added to Criteria are combined with AND. Like is used without adding any
            ' wildcard, so the caller must include one to get partial matches.
            If (param_firstname.Length > 0) Then
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.FirstName), ConditionOperator.Like, param_firstname))
            End If

            If (param_lastname.Length > 0) Then
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.LastName), ConditionOperator.Like, param_lastname))
            End If

            If (param_emailaddress1.Length > 0) Then
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.Email), ConditionOperator.Like, param_emailaddress1))
            End If


            If (param_company.Length > 0) Then
                If (entityName = EntityName.Contact) Then
                    Dim companyIdGuid As New Guid()
                    ' The False argument stops _getaccount from creating an account. If no account
                    ' matches, companyIdGuid keeps the value it was initialised with, and that
                    ' value goes into the filter.
                    If (Not _getaccount(orgSrv, config, param_company, companyIdGuid, create_company, False)) Then
                        Return False
                    End If

                    Dim entityRef_company As New EntityReference("account", companyIdGuid)

                    ' The contact's parent-customer column is compared with the account id as
                    ' text, using the same Like form as the other filters.
                    query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.ParentCustomerID), ConditionOperator.Like, entityRef_company.Id.ToString()))

                Else
                    ' Leads hold the company as text, so the name itself is matched against the
                    ' mapped Company column.
                    query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(entityName).FieldMapping(Entity.FieldName.Company), ConditionOperator.Like, param_company))
                End If
            End If

            Dim records As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_one_con).Entities

            ' The record's ID, modified and created columns were requested above, so each returned
            ' record can supply all three values.
            For Each record As Microsoft.Xrm.Sdk.Entity In records
                outColl.Add(CType(record.Attributes(config.Entities(entityName).FieldMapping(Entity.FieldName.ID)), Guid))

                Dim datemodif As DateTime = CType(record.Attributes(config.Entities(entityName).FieldMapping(Entity.FieldName.ModifiedOn)), DateTime)
                outCollDateModif.Add(String.Format("{0:s}", datemodif))

                Dim datecreated As DateTime = CType(record.Attributes(config.Entities(entityName).FieldMapping(Entity.FieldName.CreatedOn)), DateTime)
                outCollDateCreated.Add(String.Format("{0:s}", datecreated))
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (getcontacts)",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getcontacts)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Deletes every text annotation on contactid whose subject equals _skype, leaving documents
    ''' and other notes alone. It returns False after a message if the query or a delete fails, but
    ''' updateAContact ignores the result.
    ''' </summary>
    Private Shared Function _removeSkype(orgSrv As CrmServiceClient, contactid As Guid) As Boolean
        Dim ret As Boolean = False

        Try

            Dim query_note As QueryExpression = New QueryExpression(EntityName.Annotation.ToString().ToLower())
            query_note.ColumnSet = New ColumnSet("annotationid", "objectid", "subject", "notetext", "isdocument")
            query_note.Criteria.AddCondition(New ConditionExpression("objectid", ConditionOperator.Like, contactid.ToString()))
            Dim notes As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_note).Entities

            For Each note As Microsoft.Xrm.Sdk.Entity In notes
                Dim ssubject As String = ""
                If (note.Attributes.ContainsKey("subject")) Then
                    ssubject = note.Attributes("subject")
                End If

                ' Both tests must pass, so an image document whose subject happens to equal _skype
                ' is kept.
                If (_skype = ssubject) Then
                    If (Not note.Attributes("isdocument")) Then
                        orgSrv.Delete(EntityName.Annotation.ToString().ToLower(), CType(note.Attributes("annotationid"), Guid))
                    End If
                End If
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf &
                             soapEx.Detail.InnerText, "Cardiris (remove_S)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (remove_S)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Deletes every document annotation on contactid whose file name equals imagename exactly.
    ''' Text notes are never deleted here. updateAContact calls it before adding the replacement
    ''' image and ignores its result.
    ''' </summary>
    Private Shared Function _removeImage(orgSrv As CrmServiceClient, contactid As Guid, ByVal imagename As String) As Boolean
        Dim ret As Boolean = False

        ' The query is built before the Try because building it makes no service call. Only the
        ' retrieve and delete calls below can fail.
        Dim query_note As Query.QueryExpression = New QueryExpression(EntityName.Annotation.ToString().ToLower())
        query_note.ColumnSet = New ColumnSet("annotationid", "objectid", "isdocument", "filename")
        query_note.Criteria.AddCondition(New ConditionExpression("objectid", ConditionOperator.Like, contactid.ToString()))
        Try
            Dim notes As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_note).Entities

            For Each note As Microsoft.Xrm.Sdk.Entity In notes
                Dim filename As String = ""
                If (note.Attributes.ContainsKey("filename")) Then
                    filename = note.Attributes("filename")
                End If

                If (imagename = filename) Then
                    If (note.Attributes("isdocument")) Then
                        orgSrv.Delete(EntityName.Annotation.ToString().ToLower(), CType(note.Attributes("annotationid"), Guid))
                    End If
                End If
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "Cardiris (removeImage)", _
            MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (removeImage)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Puts the ids of every active contact, or of every lead, into a new outColl list. It uses the
    ''' same status and not-null conditions as getcontactsFromQuery, but without its optional
    ''' filters or date columns.
    ''' </summary>
    Private Shared Function _getcontacts(orgSrv As CrmServiceClient, config As Configuration, targetEntity As EntityName,
                                           ByRef outColl As List(Of Guid)) As Boolean
        Dim ret As Boolean = False

        Try
            ' A fresh list is created on each call, so ids from a previous call are never mixed
            ' in.
            outColl = New List(Of Guid)
            Dim query_one_con As QueryExpression = New QueryExpression(targetEntity.ToString().ToLower())
            query_one_con.ColumnSet = New Query.ColumnSet(config.Entities(targetEntity).FieldMapping(Entity.FieldName.ID))

            If (targetEntity = EntityName.Contact) Then
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(targetEntity).FieldMapping(Entity.FieldName.StatusCode), ConditionOperator.Like, "1"))
            Else
                query_one_con.Criteria.AddCondition(New ConditionExpression(config.Entities(targetEntity).FieldMapping(Entity.FieldName.ID), ConditionOperator.NotNull))
            End If

            ' No paging cookie is set, so the list holds only what a single RetrieveMultiple call
            ' returns.
            Dim records As DataCollection(Of Microsoft.Xrm.Sdk.Entity) = orgSrv.RetrieveMultiple(query_one_con).Entities

            For Each record As Microsoft.Xrm.Sdk.Entity In records
                outColl.Add(CType(record.Attributes(config.Entities(targetEntity).FieldMapping(Entity.FieldName.ID)), Guid))
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & _
                            soapEx.Detail.InnerText, "Cardiris (getcontacts)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cardiris (getcontacts)", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Appends one line per attribute of the entity to coll: its logical name, display label,
    ''' attribute type and max length (empty where it has none) joined by delimiter, and for a
    ''' picklist its option labels, joined by picklist_delimiter, as the last part.
    ''' </summary>
    Public Shared Function getMetadata(orgSrv As CrmServiceClient, ByRef coll As List(Of String), entityName As String, delimiter As String, picklist_delimiter As String) As Boolean
        Dim ret As Boolean = False

        Try
            Dim request As New Messages.RetrieveEntityRequest()
            ' Attribute metadata is loaded only when the Attributes filter is set; without it,
            ' response.EntityMetadata.Attributes would not list them.
            request.EntityFilters = Metadata.EntityFilters.Attributes
            request.LogicalName = entityName
            Dim response As Messages.RetrieveEntityResponse = CType(orgSrv.Execute(request), Messages.RetrieveEntityResponse)

            For Each attribute As Metadata.AttributeMetadata In response.EntityMetadata.Attributes
                Dim label As String = ""
                ' An attribute with no display name, or with no label in the user's language, gets
                ' an empty label instead of raising.
                If (attribute.DisplayName IsNot Nothing AndAlso attribute.DisplayName.UserLocalizedLabel IsNot Nothing) Then
                    label = attribute.DisplayName.UserLocalizedLabel.Label
                End If

                Dim maxLength As String = ""
                ' Only string and memo attributes have a length limit, so every other type leaves
                ' this part empty.
                If (TypeOf attribute Is Metadata.StringAttributeMetadata) Then
                    maxLength = CStr(CType(attribute, Metadata.StringAttributeMetadata).MaxLength)
                ElseIf (TypeOf attribute Is Metadata.MemoAttributeMetadata) Then
                    maxLength = CStr(CType(attribute, Metadata.MemoAttributeMetadata).MaxLength)
                End If

                ' The four parts are always present, even when empty. For example, with delimiter
                ' ";" and picklist_delimiter "|", a picklist field with options Red and Blue gives
                ' "field;Field;Picklist;;Red|Blue".
                Dim line As String = attribute.LogicalName & delimiter & label & delimiter & attribute.AttributeType.ToString() & delimiter & maxLength

                ' Every EnumAttributeMetadata subtype, such as picklist, state and status
                ' attributes, gets a fifth part listing its option labels in the order the service
                ' returns them.
                If (TypeOf attribute Is Metadata.EnumAttributeMetadata) Then
                    Dim options As New List(Of String)
                    For Each optionItem As Metadata.OptionMetadata In CType(attribute, Metadata.EnumAttributeMetadata).OptionSet.Options
                        options.Add(optionItem.Label.UserLocalizedLabel.Label)
                    Next
                    line = line & delimiter & String.Join(picklist_delimiter, options)
                End If

                ' Lines are appended to coll, which is neither created nor cleared here, so the
                ' caller must pass an existing list.
                coll.Add(line)
            Next

            ret = True

        Catch soapEx As Protocols.SoapException
            MessageBox.Show(soapEx.Message & vbCr & vbLf & soapEx.Detail.InnerText, "getMetadata",
                             MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "getMetadata", MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ret = False
        End Try

        Return ret
    End Function
End Class
