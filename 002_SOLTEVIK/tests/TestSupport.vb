Imports Microsoft.Xrm.Sdk
Imports Microsoft.Xrm.Sdk.Query
Imports Microsoft.Xrm.Tooling.Connector

''' <summary>
''' What the tests share: the captions the host passes, the sample INI, a connected imp_exp, and a
''' client of the same in-memory organisation to look at what was stored.
''' </summary>
Friend Module TestSupport
    Public Const Captions As String = "Title|Type|Office 365|Online|On premises|Windows|IFD|Url|User|Password|Domain|Device|Device password|OK|Cancel"
    Public ReadOnly IniPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SOLTEVIK.ini")
    Public ReadOnly Service As New CrmServiceClient("AuthType=AD;Url=http://crm.test/org")

    Public ReadOnly Property Settings As SOLTEVIK.My.MySettings
        Get
            Return SOLTEVIK.My.MySettings.Default
        End Get
    End Property

    ''' <summary>The sample INI with another selected entity.</summary>
    Public Function IniFor(entity As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "soltevik-" & entity & ".ini")
        File.WriteAllText(path, File.ReadAllText(IniPath).Replace("CRMEntity=Contact", "CRMEntity=" & entity))
        Return path
    End Function

    ''' <summary>Closes every message box, and cancels a login dialog.</summary>
    Public Function ClosingDialogs() As Dialogs
        Return New Dialogs(Sub(form) form.Close())
    End Function

    Public Sub StoreWindowsLogin()
        Settings.conType = ConnectionType.OnPremisesWin
        Settings.server = "http://crm.test/org"
    End Sub

    Public Function Connected(Optional entity As String = "Contact") As imp_exp
        StoreWindowsLogin()
        Dim crm As New imp_exp()
        Assert.True(crm.getCRMService(Captions, IniFor(entity)))
        Return crm
    End Function

    Public Function Unique(prefix As String) As String
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Public Function TempFile(bytes As Byte()) As String
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllBytes(path, bytes)
        Return path
    End Function

    ''' <summary>Adds a card with the given values and no images; returns the new record's id.</summary>
    Public Function AddCard(crm As imp_exp, first As String, last As String, company As String,
                            Optional email As String = "", Optional skype As String = "", Optional notes As String = "") As Guid
        Assert.True(crm.addcontact(first, last, "", "", "", "", "", "", "", "", "", "", "", "", email, "", skype, company, notes,
                                   "", "", "", "", "", ""))
        Return New Guid(crm.GetcontactidFromAddContact())
    End Function

    Public Function Record(entityName As String, id As Guid) As Microsoft.Xrm.Sdk.Entity
        Return Service.Retrieve(entityName, id, New ColumnSet(True))
    End Function

    ''' <summary>The notes (annotations) stored on a record.</summary>
    Public Function NotesOf(id As Guid) As List(Of Microsoft.Xrm.Sdk.Entity)
        Dim query As New QueryExpression("annotation") With {.ColumnSet = New ColumnSet(True)}
        query.Criteria.AddCondition("objectid", ConditionOperator.Like, id.ToString())
        Return Service.RetrieveMultiple(query).Entities.ToList()
    End Function

    Public Function TextNote(id As Guid, subject As String) As String
        Return NotesOf(id).Single(Function(n) Not n("isdocument") AndAlso n("subject") = subject)("notetext")
    End Function

    ''' <summary>Each stored image's file name with its bytes.</summary>
    Public Function ImagesOf(id As Guid) As Dictionary(Of String, Byte())
        Return NotesOf(id).Where(Function(n) n("isdocument")).ToDictionary(Function(n) CStr(n("filename")), Function(n) Convert.FromBase64String(n("documentbody")))
    End Function
End Module
