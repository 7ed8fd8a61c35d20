/*
 * Drives the Salesforce Export over HTTP against a SalesforceStub run inside the test process.
 * StubFixture picks a free local port, starts the stub there and points the web service URL
 * setting at it. Each test then connects with a login the stub knows, describes Contact fields or
 * sends contacts, and reads back what the stub stored in its Records. Refusals are checked through
 * the ErrorCode of the thrown export exception.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using BRAROZO.Common.Export;
using BRAROZO.Solnevio.Data;
using BRAROZO.Solnevio.Export;
using Xunit;
using SalesforceExport = BRAROZO.Solnevio.Export.Salesforce.Export;

namespace BRAROZO.Tests
{
    /// <summary>The Salesforce stand-in, started in this process, and the web service URL pointed at it.</summary>
    public class StubFixture : IDisposable
    {
        public readonly SalesforceStub.SalesforceStub Stub = new SalesforceStub.SalesforceStub(AppDomain.CurrentDomain.BaseDirectory);

        public StubFixture()
        {
            // Port 0 lets the system pick a free port; the probe is stopped at once so the stub
            // can listen on that port.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string prefix = "http://localhost:" + port + "/";
            Stub.Start(prefix);
            // Changes the setting in memory only, so Export's web service calls reach the stub for
            // the rest of the test run.
            global::Salesforce.Properties.Settings.Default["Salesforce_sforce_SforceService"] = prefix + "services/Soap/u/39.0";
        }

        public void Dispose()
        {
            Stub.Stop();
        }
    }

    /// <summary>
    /// The fixture, and so the stub's Records, is shared by all tests in this class and kept
    /// between them. Each test therefore uses its own company name and filters records by it.
    /// </summary>
    public class ExportTests : IClassFixture<StubFixture>
    {
        private readonly SalesforceStub.SalesforceStub _stub;

        public ExportTests(StubFixture fixture)
        {
            _stub = fixture.Stub;
        }

        private static SalesforceExport Connected()
        {
            SalesforceExport export = new SalesforceExport();
            export.Connect("anne@example.com", "Secret-1", "TOKEN1");
            return export;
        }

        private static ErrorCode ErrorOf(Action action)
        {
            return Assert.Throws<BRAROZO.Common.Export.Exception>(action).ErrorCode;
        }

        /// <summary>
        /// Company goes to Account.Name, and AccountId links the Contact to it; each call connects
        /// again.
        /// </summary>
        private static void Send(string lastName, string company, string email, string picturePath = "")
        {
            Contact contact = new Contact("Cards", true, false, "Categories", "Custom fields");
            contact.AddCategory("Fair");
            contact.SetFieldValue(CIFieldsID.LastName, lastName);
            contact.SetFieldValue(CIFieldsID.Company, company);
            contact.SetFieldValue(CIFieldsID.Email, email);
            contact.SetFieldValue(CIFieldsID.Notes, "Call back");
            contact.SetFieldValue(CIFieldsID.PicturePath, picturePath);
            FieldMapping mapping = new FieldMapping("Contact");
            mapping.Add(CIFieldsID.LastName, new EntityAndFieldName("Contact", "LastName"));
            mapping.Add(CIFieldsID.Email, new EntityAndFieldName("Contact", "Email"));
            mapping.Add(CIFieldsID.Notes, new EntityAndFieldName("Contact", "Description"));
            mapping.Add(CIFieldsID.Company, new EntityAndFieldName("Account", "Name"));
            mapping.AddParent("AccountId", "Account");
            Connected().SendContact(contact, mapping);
        }

        [Fact]
        public void ConnectAcceptsTheLoginAndTellsEachRefusal()
        {
            Assert.True(Connected().IsConnected);
            // Each refused login maps to its own ErrorCode.
            Assert.Equal(ErrorCode.login, ErrorOf(() => new SalesforceExport().Connect("anne@example.com", "wrong", "TOKEN1")));
            Assert.Equal(ErrorCode.loginAPIDisabled, ErrorOf(() => new SalesforceExport().Connect("noapi@example.com", "Secret-3", "TOKEN3")));
            Assert.Equal(ErrorCode.loginPasswordExpired, ErrorOf(() => new SalesforceExport().Connect("old@example.com", "Secret-2", "TOKEN2")));
        }

        [Fact]
        public void DescribesTheTextFieldsOfAnObject()
        {
            SalesforceExport export = Connected();
            var names = export.GetFieldsName("Contact");
            Assert.Contains("LastName", names);
            Assert.Contains("Email", names);
            // Only text fields are listed: the AccountId lookup, the Birthdate date and Id are
            // left out.
            Assert.DoesNotContain("AccountId", names);
            Assert.DoesNotContain("Birthdate", names);
            Assert.DoesNotContain("Id", names);

            string label;
            // The field name matches in any case.
            export.GetFieldDisplayName("Contact", "mailingcity", out label);
            Assert.Equal("Mailing City", label);
            Assert.Equal(80, export.GetFieldLength("Contact", "LastName"));
            Assert.True(export.IsWritableField("Contact", "LastName"));
            // An unknown field gives invalidFieldName.
            Assert.Equal(ErrorCode.invalidFieldName, ErrorOf(() => export.GetFieldLength("Contact", "Nickname")));
        }

        [Fact]
        public void SendsTheContactWithItsCompanyAndPicture()
        {
            string picture = Path.GetTempFileName();
            File.WriteAllBytes(picture, new byte[] { 137, 80, 78, 71, 1, 2, 3 });
            Send("Martin", "Globex", "anne@globex.example", picture);
            Send("Brown", "Globex", "bob@globex.example");
            File.Delete(picture);

            // Two sends with company Globex leave one Account, so the second contact reuses it.
            var account = Assert.Single(_stub.Records["Account"], r => r["Name"] == "Globex");
            var contacts = _stub.Records["Contact"].Where(r => r["AccountId"] == account["Id"]).ToList();
            Assert.Equal(new[] { "Martin", "Brown" }, contacts.Select(c => c["LastName"]));
            // Its Description holds the categories block and then the Notes text; there is no
            // custom-field block because none were added.
            Assert.Equal("Categories: Cards, Cards - Fair\n\nCall back", contacts[0]["Description"]);
            // Only the first contact got a picture. It arrives as one Attachment whose ParentId is
            // the contact's Id, named after the file, with the file's bytes base64-encoded in
            // Body.
            var attachment = Assert.Single(_stub.Records["Attachment"], r => r["ParentId"] == contacts[0]["Id"]);
            Assert.Equal(Path.GetFileName(picture), attachment["Name"]);
            Assert.Equal(new byte[] { 137, 80, 78, 71, 1, 2, 3 }, Convert.FromBase64String(attachment["Body"]));
        }

        [Fact]
        public void RefusedContactsGiveTheirErrorCode()
        {
            Assert.Equal(ErrorCode.requiredFieldMissing, ErrorOf(() => Send("", "Initech", "no.name@initech.example")));
            Assert.Equal(ErrorCode.invalidEmailAddress, ErrorOf(() => Send("Lee", "Initech", "lee-at-initech")));
            Send("Chen", "Initech", "chen@initech.example");
            // The same email in other letter case counts as a duplicate.
            Assert.Equal(ErrorCode.duplicates, ErrorOf(() => Send("Chen", "Initech", "CHEN@initech.example")));
            // 81 characters exceed the 80 allowed for LastName, and the refusal comes back as the
            // general createEntity code.
            Assert.Equal(ErrorCode.createEntity, ErrorOf(() => Send(new string('x', 81), "Initech", "long@initech.example")));
        }
    }
}
