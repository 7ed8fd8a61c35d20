/*
 * Checks Contact and FieldMapping without any server. It covers how categories, custom fields and
 * text make up Notes, and how the mapping stores card-field targets, parents and children and
 * hands out values per entity.
 */
using System.Collections.Generic;
using BRAROZO.Solnevio.Data;
using BRAROZO.Solnevio.Export;
using Xunit;

namespace BRAROZO.Tests
{
    public class ContactAndMappingTests
    {
        [Fact]
        public void NotesJoinCategoriesCustomFieldsAndText()
        {
            Contact contact = new Contact("Cards", true, true, "Categories", "Custom fields");
            contact.AddCategory("VIP");
            // The repeated category is dropped, and so is the second custom field named Badge:
            // only "Badge = 42" appears below.
            contact.AddCategory("VIP");
            contact.AddCustomField(new CustomField("Badge", "42"));
            contact.AddCustomField(new CustomField("Badge", "43"));
            contact.SetFieldValue(CIFieldsID.Notes, "Met at the fair");

            // The default group is itself the first category, and each added one becomes "Cards -
            // " followed by its name.
            Assert.Equal(new[] { "Cards", "Cards - VIP" }, contact.Categories);
            // Notes layout: "Categories: " with the list, a blank line, "Custom fields:" with one
            // "name = value" line each, a blank line, then the text.
            Assert.Equal("Categories: Cards, Cards - VIP\n\nCustom fields:\nBadge = 42\n\nMet at the fair",
                contact.GetFieldValue(CIFieldsID.Notes));
        }

        [Fact]
        public void NotesAloneWithoutDefaultGroupOrJoining()
        {
            // With both flags off, categories get no group, and Notes holds only its own text,
            // which is empty until set.
            Contact contact = new Contact("", false, false, "Categories", "Custom fields");
            contact.AddCategory("VIP");
            contact.AddCustomField(new CustomField("Badge", "42"));
            Assert.Equal("", contact.GetFieldValue(CIFieldsID.Notes));
            contact.SetFieldValue(CIFieldsID.Notes, "Plain");
            Assert.Equal(new[] { "VIP" }, contact.Categories);
            Assert.Equal("Plain", contact.GetFieldValue(CIFieldsID.Notes));
        }

        [Fact]
        public void MappingIgnoresDuplicatePairsAndGivesValuesPerEntity()
        {
            FieldMapping mapping = new FieldMapping("Contact");
            mapping.Add(CIFieldsID.LastName, new EntityAndFieldName("Contact", "LastName"));
            // The same pair in other letter case is ignored, so LastName keeps a single target.
            mapping.Add(CIFieldsID.LastName, new EntityAndFieldName("contact", "lastname"));
            mapping.Add(CIFieldsID.Company, new EntityAndFieldName("Account", "Name"));
            mapping.Add(CIFieldsID.Phone, new EntityAndFieldName("Contact", "Phone"));
            // One card field may feed several targets, here two on Contact and one on Account.
            mapping.Add(CIFieldsID.Phone, new EntityAndFieldName("Account", "Phone"));
            mapping.Add(CIFieldsID.Phone, new EntityAndFieldName("Contact", "OtherPhone"));
            mapping.AddParent("AccountId", "Account");
            mapping.AddChild(new EntityAndFieldName("Note", "ParentId"));

            Assert.Single(mapping.GetMappingByCIFieldID(CIFieldsID.LastName));
            // Entity names match in any case; each card field appears once, in the order it was
            // added.
            Assert.Equal(new[] { CIFieldsID.LastName, CIFieldsID.Phone }, mapping.GetMappedCIFields("CONTACT"));
            Assert.Equal(new[] { "Account" }, mapping.GetParents());
            Assert.Equal(new[] { "Note" }, mapping.GetChildren());

            Link link;
            Assert.True(mapping.GetLinkToAParent("account", out link));
            Assert.Equal("AccountId", link.Child.FieldName);
            Assert.False(mapping.GetLinkToAParent("Lead", out link));
            // On failure the link comes back null as well as the result false.
            Assert.Null(link);
            Assert.True(mapping.GetLinkFromAChild("note", out link));
            Assert.Equal("Contact", link.ParentEntityName);

            CIFieldsID id = CIFieldsID.Notes;
            // The reverse lookup also ignores case and sets id through the ref argument when it
            // finds the pair.
            Assert.True(mapping.GetCardirisField(new EntityAndFieldName("ACCOUNT", "name"), ref id));
            Assert.Equal(CIFieldsID.Company, id);

            Contact contact = new Contact(null, false, false, "", "");
            contact.SetFieldValue(CIFieldsID.LastName, "Smith");
            contact.SetFieldValue(CIFieldsID.Company, "Acme");
            contact.SetFieldValue(CIFieldsID.Phone, "+1 555 0100");
            // Values are keyed by the field names as written in the mapping; the Phone value goes
            // to Account.Phone, Contact.Phone and Contact.OtherPhone.
            Assert.Equal(new Dictionary<string, string> { { "Name", "Acme" }, { "Phone", "+1 555 0100" } },
                mapping.FieldNameFielValue_By_Entity_Name(contact, mapping, "Account"));
            Assert.Equal(new Dictionary<string, string> { { "LastName", "Smith" }, { "Phone", "+1 555 0100" }, { "OtherPhone", "+1 555 0100" } },
                mapping.FieldNameFielValue_By_Entity_Name(contact, mapping, "Contact"));
        }
    }
}
