''' <summary>The INI reading and caption splitting that connecting rests on.</summary>
Public Class ConfigurationTests

    <Fact>
    Public Sub IniSectionsAndKeysIgnoreCaseAndComments()
        Dim path = TempFile({})
        ' The file holds a comment line, a blank line, a key written in lower case with spaces
        ' around '=', and a commented-out Title row.
        File.WriteAllLines(path, {"; mapping", "[EntityMapping]", "crmentity = Lead", "", "[FieldMapping-contact]", "; Title=none",
                                  "First name=firstname", "Address=address1_line1+address1_line2", "Title=jobtitle"})
        Dim ini As New ComINI()
        Assert.True(ini.ExisteSection(path, "entitymapping"))
        Assert.False(ini.ExisteSection(path, "FieldMapping-lead"))
        ' The section and the key are looked up in a different case than written, and the spaces
        ' are trimmed from the value.
        Assert.Equal("Lead", ini.GetCle(path, "ENTITYMAPPING", "CRMEntity"))
        Assert.Null(ini.GetCle(path, "EntityMapping", "Missing"))
        ' The "; Title=none" row is absent, and the section name matches despite its case.
        Assert.Equal({"First name=firstname", "Address=address1_line1+address1_line2", "Title=jobtitle"}, ini.GetSectionCles(path, "FieldMapping-Contact"))

        Dim config As New Configuration()
        config.Init(path)
        Assert.Equal("Lead", config.SelectedEntity)
        ' "address1_line1+address1_line2" splits on '+': the second part maps to AddressLine2, and
        ' AddressLine3 gets "" because there is no third part.
        Assert.Equal("address1_line2", config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine2))
        Assert.Equal("", config.Entities(EntityName.Contact).FieldMapping(Entity.FieldName.AddressLine3))
        Assert.Equal("160", New Entity(EntityName.Account, IniPath).FieldAttribute("name", Entity.AttributeName.MaxLength))
    End Sub

    <Fact>
    Public Sub CaptionsSplitWithTheForceFlagFirst()
        ' forced starts True, and splitLngStr sets it False because the captions lack the flag.
        Dim forced As Boolean = True
        Assert.Equal("Type", Helpers.splitLngStr(Captions, forced).labelConnType)
        Assert.False(forced)
        Dim strings = Helpers.splitLngStr(Helpers.forceDlgFlag & "|" & Captions, forced)
        Assert.True(forced)
        ' The flag is not counted as a caption, so the title is still the first.
        Assert.Equal("Title", strings.dlgTitle)
        Assert.Equal("Cancel", strings.butonCancel)
    End Sub

End Class
