' Builds, for one CRM entity kind, the lookup tables that translate the program's own field names
' into CRM attribute names and that give each CRM field its maximum length, all read from an .INI
' file through ComINI. The constructor does all the work once: it picks the entity with a Select
' Case, adds a few attribute names fixed in code, parses the "MetaData-FieldLength-<entity>"
' section into _fieldAttribute, then reads the "FieldMapping-<entity>" section into _fieldMapping.
' FieldMapping and FieldAttribute are plain read-only lookups over those two dictionaries and
' never change them. An EntityName with no case, such as Annotation, yields an Entity whose
' lookups both start empty.
Imports System.Collections.Generic

Public Class Entity

#Region "Doc"
    ''' <summary>
    ''' Key = field name, Name = CRM field name
    ''' </summary>
    ''' <example>new KeyValuePair[Entity.FieldName.AddressLine1, "address1_line1"]</example>
#End Region
    ''' <summary>
    ''' Which FieldName keys exist depends on the entity: Account has no FirstName or Email, Contact
    ''' alone has StatusCode and ParentCustomerID, and only Lead has Company. Keys are added with
    ''' Add, so each key is written once per instance.
    ''' </summary>
    Private _fieldMapping As Dictionary(Of Entity.FieldName, String) = New Dictionary(Of Entity.FieldName, String)

#Region "Doc"
    ''' <summary>
    ''' Key = Entity field name, Key2 = attribute name, Value = attribute value
    ''' </summary>
    ''' <example>New KeyValuePair[Of String, Dictionary[Of Entity.AttributeName, String]]("accountid", New KeyValuePair[Of Entity.AttributeName, String](Entity.AttributeName.Type, "String"))</example>
#End Region
    ''' <summary>
    ''' The outer key is the text to the left of "=" in a metadata row; the inner value is kept as
    ''' the raw string to the right and is never parsed as a number here.
    ''' </summary>
    Private _fieldAttribute As Dictionary(Of String, Dictionary(Of Entity.AttributeName, String)) = New Dictionary(Of String, Dictionary(Of Entity.AttributeName, String))

    ''' <summary>
    ''' Every member is mapped by at least one entity, but no single entity maps them all.
    ''' </summary>
    Public Enum FieldName
        AddressLine1
        AddressLine2
        AddressLine3
        City
        Company
        Country
        CreatedOn
        Email
        Fax
        FirstName
        FullName
        ID
        LastName
        Mobile
        ModifiedOn
        Name
        Notes
        ParentCustomerID
        Phone
        SecondPhone
        Skype
        State
        StatusCode
        Title
        Website
        ZipCode
    End Enum

    ''' <summary>
    ''' MaxLength is the only inner key the constructor ever stores, so it is the only value
    ''' FieldAttribute can return.
    ''' </summary>
    Public Enum AttributeName
        MaxLength
    End Enum

    ''' <summary>
    ''' Straight indexer lookup, so asking for a FieldName this entity never added, e.g. FirstName
    ''' on an Account, raises KeyNotFoundException rather than returning Nothing.
    ''' </summary>
    Public Function FieldMapping(ByVal key As FieldName) As String
        Return _fieldMapping(key)
    End Function

    ''' <summary>
    ''' Two-level lookup: first by CRM field name, with the dictionary's default case-sensitive
    ''' comparison, then by attribute; a field name absent from the metadata section raises
    ''' KeyNotFoundException.
    ''' </summary>
    Public Function FieldAttribute(ByVal keyFieldName As String, ByVal keyAttributeName As AttributeName) As String
        Return _fieldAttribute(keyFieldName)(keyAttributeName)
    End Function

#Region "Doc"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Name">Name of the entity</param>
    ''' <param name="Path_INI_file">Path to .INI file</param>
#End Region
    ''' <summary>
    ''' Reads the .INI file afresh for every instance; Configuration.Init calls it once per entity
    ''' with the same path.
    ''' </summary>
    Public Sub New(ByVal Name As EntityName, ByVal Path_INI_file As String)
        Dim ini As New ComINI()

        _fieldMapping.Clear()
        _fieldAttribute.Clear()

        Select Case Name

            'Account
            Case EntityName.Account
                ' The key attribute name is fixed in code and never read from the .INI file.
                _fieldMapping.Add(FieldName.ID, "accountid")
                'Field attribute
                For Each row As String In ini.GetSectionCles(Path_INI_file, "MetaData-FieldLength-account")
                    ' Each row is expected as "name=value": "name=100" stores MaxLength "100" for
                    ' "name", while a row with no "=" or with two of them gives a part count other
                    ' than 2 and is skipped. A name seen twice makes Add throw.
                    Dim parts = row.Split("=")
                    If parts.Length = 2 Then
                        _fieldAttribute.Add(parts(0), New Dictionary(Of Entity.AttributeName, String))
                        _fieldAttribute(parts(0)).Add(AttributeName.MaxLength, parts(1))
                    End If
                Next

                ' For accounts the .INI key "Company" feeds FieldName.Name, not FieldName.Company.
                _fieldMapping.Add(FieldName.Name, ini.GetCle(Path_INI_file, "FieldMapping-account", "Company"))
                _fieldMapping.Add(FieldName.City, ini.GetCle(Path_INI_file, "FieldMapping-account", "City"))
                _fieldMapping.Add(FieldName.ZipCode, ini.GetCle(Path_INI_file, "FieldMapping-account", "Zip code"))
                _fieldMapping.Add(FieldName.State, ini.GetCle(Path_INI_file, "FieldMapping-account", "State"))
                _fieldMapping.Add(FieldName.Country, ini.GetCle(Path_INI_file, "FieldMapping-account", "Country"))
                _fieldMapping.Add(FieldName.Phone, ini.GetCle(Path_INI_file, "FieldMapping-account", "Phone"))
                _fieldMapping.Add(FieldName.SecondPhone, ini.GetCle(Path_INI_file, "FieldMapping-account", "Second phone"))
                _fieldMapping.Add(FieldName.Fax, ini.GetCle(Path_INI_file, "FieldMapping-account", "Fax"))
                _fieldMapping.Add(FieldName.Website, ini.GetCle(Path_INI_file, "FieldMapping-account", "Website"))

                Dim address As String = ini.GetCle(Path_INI_file, "FieldMapping-account", "Address")
                If address IsNot Nothing Then
                    Dim arrayAddress As String() = address.Split("+")
                    If arrayAddress.Length > 0 Then _fieldMapping.Add(FieldName.AddressLine1, arrayAddress(0))
                    If arrayAddress.Length > 1 Then _fieldMapping.Add(FieldName.AddressLine2, arrayAddress(1))
                    If arrayAddress.Length > 2 Then _fieldMapping.Add(FieldName.AddressLine3, arrayAddress(2))
                End If

                'Add address1_line1, address1_line2, address1_line3 if they are not specified in the .INI File
                If _fieldMapping.ContainsKey(FieldName.AddressLine1) = False Then _fieldMapping.Add(FieldName.AddressLine1, "")
                ' These fallbacks ensure AddressLine1 to AddressLine3 always exist for this
                ' entity, so FieldMapping on them never throws; an empty string marks a line with
                ' no CRM field.
                If _fieldMapping.ContainsKey(FieldName.AddressLine2) = False Then _fieldMapping.Add(FieldName.AddressLine2, "")
                If _fieldMapping.ContainsKey(FieldName.AddressLine3) = False Then _fieldMapping.Add(FieldName.AddressLine3, "")
                'Contact
            Case EntityName.Contact
                ' Status, timestamp, parent and full-name attribute names are fixed in code; only
                ' the user-editable fields further down come from the .INI file.
                _fieldMapping.Add(FieldName.ID, "contactid")
                _fieldMapping.Add(FieldName.StatusCode, "statuscode")
                _fieldMapping.Add(FieldName.ModifiedOn, "modifiedon")
                _fieldMapping.Add(FieldName.CreatedOn, "createdon")
                _fieldMapping.Add(FieldName.ParentCustomerID, "parentcustomerid")
                _fieldMapping.Add(FieldName.FullName, "fullname") '!\ Not in the .INI file

                'Field attribute
                For Each row As String In ini.GetSectionCles(Path_INI_file, "MetaData-FieldLength-contact")
                    ' Same "name=value" rule as for accounts: rows that do not split into exactly
                    ' two parts are ignored.
                    Dim parts = row.Split("=")
                    If parts.Length = 2 Then
                        _fieldAttribute.Add(parts(0), New Dictionary(Of Entity.AttributeName, String))
                        _fieldAttribute(parts(0)).Add(AttributeName.MaxLength, parts(1))
                    End If
                Next

                ' Values from GetCle are stored as returned, with no check for Nothing, so a key
                ' missing from the section still gets an entry holding whatever GetCle gives back.
                _fieldMapping.Add(FieldName.FirstName, ini.GetCle(Path_INI_file, "FieldMapping-contact", "First name"))
                _fieldMapping.Add(FieldName.LastName, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Last name"))
                _fieldMapping.Add(FieldName.Title, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Title"))
                _fieldMapping.Add(FieldName.City, ini.GetCle(Path_INI_file, "FieldMapping-contact", "City"))
                _fieldMapping.Add(FieldName.ZipCode, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Zip code"))
                _fieldMapping.Add(FieldName.State, ini.GetCle(Path_INI_file, "FieldMapping-contact", "State"))
                _fieldMapping.Add(FieldName.Country, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Country"))
                _fieldMapping.Add(FieldName.Phone, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Phone"))
                _fieldMapping.Add(FieldName.SecondPhone, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Second phone"))
                _fieldMapping.Add(FieldName.Mobile, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Mobile"))
                _fieldMapping.Add(FieldName.Skype, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Skype"))
                _fieldMapping.Add(FieldName.Fax, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Fax"))
                _fieldMapping.Add(FieldName.Email, ini.GetCle(Path_INI_file, "FieldMapping-contact", "E-mail"))
                _fieldMapping.Add(FieldName.Website, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Website"))
                _fieldMapping.Add(FieldName.Notes, ini.GetCle(Path_INI_file, "FieldMapping-contact", "Notes"))

                ' Same "+"-separated address rule as for accounts, read from this entity's own
                ' section.
                Dim address As String = ini.GetCle(Path_INI_file, "FieldMapping-contact", "Address")
                If address IsNot Nothing Then
                    Dim arrayAddress As String() = address.Split("+")
                    If arrayAddress.Length > 0 Then _fieldMapping.Add(FieldName.AddressLine1, arrayAddress(0))
                    If arrayAddress.Length > 1 Then _fieldMapping.Add(FieldName.AddressLine2, arrayAddress(1))
                    If arrayAddress.Length > 2 Then _fieldMapping.Add(FieldName.AddressLine3, arrayAddress(2))
                End If
                'Add address1_line1, address1_line2, address1_line3 if they are not specified in the .INI File
                If _fieldMapping.ContainsKey(FieldName.AddressLine1) = False Then _fieldMapping.Add(FieldName.AddressLine1, "")
                ' Fallbacks keep all three address lines present, so later lookups on them cannot
                ' fail.
                If _fieldMapping.ContainsKey(FieldName.AddressLine2) = False Then _fieldMapping.Add(FieldName.AddressLine2, "")
                If _fieldMapping.ContainsKey(FieldName.AddressLine3) = False Then _fieldMapping.Add(FieldName.AddressLine3, "")
                'Lead
            Case EntityName.Lead
                ' Leads get fixed ID, timestamp and full-name attribute names, but no StatusCode
                ' or ParentCustomerID entry, so asking for those raises KeyNotFoundException.
                _fieldMapping.Add(FieldName.ID, "leadid")
                _fieldMapping.Add(FieldName.ModifiedOn, "modifiedon")
                _fieldMapping.Add(FieldName.CreatedOn, "createdon")
                _fieldMapping.Add(FieldName.FullName, "fullname") '!\ Not in the .INI file

                'Field attribute
                For Each row As String In ini.GetSectionCles(Path_INI_file, "MetaData-FieldLength-lead")
                    ' Rows that do not split into exactly two parts are skipped; a repeated name
                    ' makes Add throw.
                    Dim parts = row.Split("=")
                    If parts.Length = 2 Then
                        _fieldAttribute.Add(parts(0), New Dictionary(Of Entity.AttributeName, String))
                        _fieldAttribute(parts(0)).Add(AttributeName.MaxLength, parts(1))
                    End If
                Next

                ' Unlike Account, the "Company" key here feeds FieldName.Company, and Name is
                ' never mapped.
                _fieldMapping.Add(FieldName.Company, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Company"))
                _fieldMapping.Add(FieldName.FirstName, ini.GetCle(Path_INI_file, "FieldMapping-lead", "First name"))
                _fieldMapping.Add(FieldName.LastName, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Last name"))
                _fieldMapping.Add(FieldName.Title, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Title"))
                _fieldMapping.Add(FieldName.City, ini.GetCle(Path_INI_file, "FieldMapping-lead", "City"))
                _fieldMapping.Add(FieldName.ZipCode, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Zip code"))
                _fieldMapping.Add(FieldName.State, ini.GetCle(Path_INI_file, "FieldMapping-lead", "State"))
                _fieldMapping.Add(FieldName.Country, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Country"))
                _fieldMapping.Add(FieldName.Phone, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Phone"))
                _fieldMapping.Add(FieldName.SecondPhone, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Second phone"))
                _fieldMapping.Add(FieldName.Mobile, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Mobile"))
                _fieldMapping.Add(FieldName.Skype, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Skype"))
                _fieldMapping.Add(FieldName.Fax, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Fax"))
                _fieldMapping.Add(FieldName.Email, ini.GetCle(Path_INI_file, "FieldMapping-lead", "E-mail"))
                _fieldMapping.Add(FieldName.Website, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Website"))
                _fieldMapping.Add(FieldName.Notes, ini.GetCle(Path_INI_file, "FieldMapping-lead", "Notes"))

                ' Up to three "+"-separated attribute names become the address lines; extra parts
                ' are ignored.
                Dim address As String = ini.GetCle(Path_INI_file, "FieldMapping-lead", "Address")
                If address IsNot Nothing Then
                    Dim arrayAddress As String() = address.Split("+")
                    If arrayAddress.Length > 0 Then _fieldMapping.Add(FieldName.AddressLine1, arrayAddress(0))
                    If arrayAddress.Length > 1 Then _fieldMapping.Add(FieldName.AddressLine2, arrayAddress(1))
                    If arrayAddress.Length > 2 Then _fieldMapping.Add(FieldName.AddressLine3, arrayAddress(2))
                End If
                'Add address1_line1, address1_line2, address1_line3 if they are not specified in the .INI File
                If _fieldMapping.ContainsKey(FieldName.AddressLine1) = False Then _fieldMapping.Add(FieldName.AddressLine1, "")
                ' Missing address lines are filled with "" so every address FieldName resolves for
                ' leads too.
                If _fieldMapping.ContainsKey(FieldName.AddressLine2) = False Then _fieldMapping.Add(FieldName.AddressLine2, "")
                If _fieldMapping.ContainsKey(FieldName.AddressLine3) = False Then _fieldMapping.Add(FieldName.AddressLine3, "")
        End Select
    End Sub

End Class
