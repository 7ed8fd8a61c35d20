''' <summary>Entity metadata, whether an entity exists, and choosing an organisation.</summary>
Public Class MetadataTests

    ''' <summary>
    ''' Drains the metadata collection until get_Next_Coll_metadata returns "".
    ''' </summary>
    Private Shared Function Lines(crm As imp_exp) As List(Of String)
        Dim all As New List(Of String)
        Dim line As String = crm.get_Next_Coll_metadata()
        While line <> ""
            all.Add(line)
            line = crm.get_Next_Coll_metadata()
        End While
        Return all
    End Function

    <Fact>
    Public Sub MetadataLinesForContactAndLead()
        Dim crm = Connected()
        Assert.True(crm.getMetadata("contact", ";", ","))
        ' A second getMetadata adds to the collection: lines of both entities come back, each
        ' built with its own separators.
        Assert.True(crm.getMetadata("lead", "|", "/"))
        Dim all = Lines(crm)
        ' Each line holds the logical name, display name, type, maximum length and options.
        ' Lookups and picklists leave the length empty.
        Assert.Contains("lastname;Last Name;String;50", all)
        Assert.Contains("parentcustomerid;Company Name;Lookup;", all)
        Assert.Contains("statuscode;Status Reason;Picklist;;Active,Inactive", all)
        Assert.Contains("companyname|Company Name|String|100", all)
        Assert.Contains("statuscode|Status Reason|Picklist||New/Contacted/Qualified", all)

        Assert.True(crm.getMetadata("contact", ";", ","))
        ' clearcoll_Coll_metadata empties the collection, so the next read gives "".
        Assert.True(crm.clearcoll_Coll_metadata())
        Assert.Equal("", crm.get_Next_Coll_metadata())
        Using dialogs = ClosingDialogs()
            Assert.False(crm.getMetadata("nosuchentity", ";", ","))
            Assert.Equal({"message"}, dialogs.Seen)
            ' An imp_exp that never connected gives False without a further dialog, since Seen
            ' keeps one message.
            Assert.False(New imp_exp().getMetadata("contact", ";", ","))
        End Using
    End Sub

    <Fact>
    Public Sub EntityExistsWithoutADialog()
        Dim crm = Connected()
        Using dialogs = ClosingDialogs()
            Assert.True(crm.EntityExists("contact"))
            Assert.False(crm.EntityExists("nosuchentity"))
            ' EntityExists answers both ways without any message box.
            Assert.Empty(dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub OrganisationChosenFromTheList()
        Using form As New Selectorgname()
            form.ListBox1.Items.AddRange({"Sales", "Support"})
            form.Show()
            ' Showing the form selects the first item, but selectedorg stays "" until Button1 is
            ' clicked.
            Assert.Equal(0, form.ListBox1.SelectedIndex)
            Assert.Equal("", form.selectedorg)
            form.ListBox1.SelectedIndex = 1
            form.Button1.PerformClick()
            Assert.Equal("Support", form.selectedorg)
        End Using
    End Sub

End Class
