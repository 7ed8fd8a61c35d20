// Plays the host's part: remembers the login, connects to Salesforce, describes the Contact
// fields and sends the contact read from a card file.
// Usage: BRAROZO.Example.exe card-file [user password security-token]
using System;
using System.IO;
using BRAROZO.Solnevio.Data;
using BRAROZO.Solnevio.Export;
using BRAROZO.Solnevio.Export.Salesforce;

namespace BRAROZO.Example
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            // Load fills the login from the stored settings. Configured is false when nothing
            // usable was stored, for instance when the password was not remembered, as ConfigTests
            // shows; the login must then come from the command line.
            Config config = Config.GetInstance("example-key-0123456789ab");
            config.Load();
            if (!config.Configured())
            {
                // All four arguments are needed only on this path. Once a login is stored, only
                // args[0], the card file, is read.
                if (args.Length < 4)
                {
                    Console.Error.WriteLine("usage: BRAROZO.Example.exe card-file [user password security-token]");
                    return 2;
                }
                config.Username = args[1];
                config.Password = args[2];
                config.SecurityToken = args[3];
                // With RememberPsw set, Save keeps the password too, so the next run finds
                // Configured true and needs only the card file.
                config.RememberPsw = true;
                config.Save();
            }

            // Only the export exception is caught; a missing card file, or a key that is not a
            // CIFieldsID name, throws out of Main.
            try
            {
                Export export = new Export();
                export.Connect(config.Username, config.Password, config.SecurityToken);
                Console.WriteLine("Connected as " + config.Username);

                foreach (string field in export.GetFieldsName("Contact"))
                {
                    string label;
                    export.GetFieldDisplayName("Contact", field, out label);
                    Console.WriteLine("Contact.{0}: \"{1}\", length {2}, {3}", field, label,
                        export.GetFieldLength("Contact", field), export.IsWritableField("Contact", field) ? "writable" : "read-only");
                }

                // ContactAndMappingTests shows what these flags do: the default group "Business
                // cards" becomes the first category and is put in front of each added one, and
                // Notes gathers the categories and custom fields ahead of its own text.
                Contact contact = new Contact("Business cards", true, true, "Categories", "Custom fields");
                // Each line is key=value, split at the first '=', so values may hold '='; lines
                // without one are skipped. "Category=VIP" adds a category. "Custom:Badge=42" adds
                // a custom field Badge, since Substring(7) drops the 7 characters of "Custom:".
                // "LastName=Smith" must name a CIFieldsID member exactly, because this Enum.Parse
                // is case-sensitive.
                foreach (string line in File.ReadAllLines(args[0]))
                {
                    int eq = line.IndexOf('=');
                    if (eq < 0) continue;
                    string key = line.Substring(0, eq), value = line.Substring(eq + 1);
                    if (key == "Category")
                        contact.AddCategory(value);
                    else if (key.StartsWith("Custom:"))
                        contact.AddCustomField(new CustomField(key.Substring(7), value));
                    else
                        contact.SetFieldValue((CIFieldsID)Enum.Parse(typeof(CIFieldsID), key), value);
                }

                FieldMapping mapping = new FieldMapping("Contact");
                // Left column: CIFieldsID names, parsed below; right column: the Salesforce
                // Contact fields they fill.
                string[,] contactFields = {
                    { "FirstName", "FirstName" }, { "LastName", "LastName" }, { "JobTitle", "Title" },
                    { "Address", "MailingStreet" }, { "City", "MailingCity" }, { "ZipCode", "MailingPostalCode" },
                    { "State", "MailingState" }, { "Country", "MailingCountry" }, { "Phone", "Phone" },
                    { "SecondPhone", "OtherPhone" }, { "Fax", "Fax" }, { "Mobile", "MobilePhone" },
                    { "Email", "Email" }, { "Notes", "Description" } };
                for (int i = 0; i < contactFields.GetLength(0); i++)
                    mapping.Add((CIFieldsID)Enum.Parse(typeof(CIFieldsID), contactFields[i, 0]), new EntityAndFieldName("Contact", contactFields[i, 1]));
                // Company and Website go to Account, and AddParent ties the Contact to it through
                // AccountId. ExportTests shows two contacts of one company sharing a single
                // Account.
                mapping.Add(CIFieldsID.Company, new EntityAndFieldName("Account", "Name"));
                mapping.Add(CIFieldsID.Website, new EntityAndFieldName("Account", "Website"));
                mapping.AddParent("AccountId", "Account");

                export.SendContact(contact, mapping);
                // Repeats the values the mapping takes from the contact for each entity; newlines,
                // as in the joined Notes, are printed escaped so each value stays on one line.
                foreach (string entity in new[] { "Account", "Contact" })
                    foreach (var field in mapping.FieldNameFielValue_By_Entity_Name(contact, mapping, entity))
                        Console.WriteLine("Sent {0}.{1} = {2}", entity, field.Key, field.Value.Replace("\n", "\\n"));
                Console.WriteLine("Sent picture " + contact.GetFieldValue(CIFieldsID.PicturePath));
                return 0;
            }
            catch (BRAROZO.Common.Export.Exception e)
            {
                Console.WriteLine("Export failed: " + e.ErrorCode + " (" + e.Message + ")");
                return 1;
            }
        }
    }
}
