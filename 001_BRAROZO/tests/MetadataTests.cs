/*
 * Checks the Load methods that build Metadata API result objects from reply text. Each element's
 * value lands in its field, missing elements give defaults, repeated elements become arrays in
 * document order, and blank or empty text still yields an object.
 */
using System;
using System.Text;
using Salesforce.sforceMetadata;
using Xunit;

namespace BRAROZO.Tests
{
    public class MetadataTests
    {
        /// <summary>
        /// XmlHelpers.ToStringArray keeps only nodes in a given namespace, so every reply declares
        /// this one as its default.
        /// </summary>
        private const string Ns = "http://soap.sforce.com/2006/04/metadata";

        [Fact]
        public void CheckDeployStatusResultHoldsTheReplyValues()
        {
            CheckDeployStatusResult result = CheckDeployStatusResult.Load(
                "<CheckDeployStatusResult xmlns='" + Ns + "'><done>false</done><numberComponentErrors>1</numberComponentErrors>" +
                "<numberComponentsDeployed>2</numberComponentsDeployed><numberComponentsTotal>3</numberComponentsTotal>" +
                "<rollbackOnError>true</rollbackOnError></CheckDeployStatusResult>");
            Assert.False(result.done);
            Assert.Equal(1, result.numberComponentErrors);
            Assert.Equal(2, result.numberComponentsDeployed);
            Assert.Equal(3, result.numberComponentsTotal);
            Assert.True(result.rollbackOnError);
            // runTestsEnabled is absent from the reply and reads as false.
            Assert.False(result.runTestsEnabled);

            // A present but empty result reads done as true, yet blank text gives done false, so
            // the two cases differ.
            Assert.True(CheckDeployStatusResult.Load("<CheckDeployStatusResult xmlns='" + Ns + "'/>").done);
            Assert.False(CheckDeployStatusResult.Load("  ").done);
        }

        [Fact]
        public void DescribeMetadataResultHoldsEachMetadataObject()
        {
            // There are two metadataObjects, and the second has no childXmlNames and no suffix.
            // There are two valueTypes: one with a single field and one with two.
            DescribeMetadataResult result = DescribeMetadataResult.Load(
                "<DescribeMetadataResult xmlns='" + Ns + "'>" +
                "<metadataObjects><childXmlNames>CustomField</childXmlNames><childXmlNames>ListView</childXmlNames>" +
                "<directoryName>objects</directoryName><inFolder>false</inFolder><metaFile>false</metaFile>" +
                "<suffix>object</suffix><xmlName>CustomObject</xmlName></metadataObjects>" +
                "<metadataObjects><directoryName>documents</directoryName><inFolder>true</inFolder><metaFile>true</metaFile>" +
                "<xmlName>Document</xmlName></metadataObjects>" +
                "<organizationNamespace>acme</organizationNamespace><partialSaveAllowed>true</partialSaveAllowed>" +
                "<testRequired>false</testRequired>" +
                "<valueTypes><valueTypeFields><ValueTypeComparison><fieldName>Name</fieldName><minOccurs>1</minOccurs></ValueTypeComparison></valueTypeFields></valueTypes>" +
                "<valueTypes><valueTypeFields><ValueTypeComparison><fieldName>Label</fieldName></ValueTypeComparison></valueTypeFields>" +
                "<valueTypeFields><ValueTypeComparison><fieldName>Type</fieldName><isNameField>true</isNameField></ValueTypeComparison></valueTypeFields></valueTypes>" +
                "</DescribeMetadataResult>");
            Assert.Equal("acme", result.organizationNamespace);
            Assert.True(result.partialSaveAllowed);
            Assert.Equal(2, result.metadataObjects.Length);
            // Repeated childXmlNames become an array in reply order.
            Assert.Equal(new[] { "CustomField", "ListView" }, result.metadataObjects[0].childXmlNames);
            Assert.Equal("CustomObject", result.metadataObjects[0].xmlName);
            Assert.Equal("objects", result.metadataObjects[0].directoryName);
            Assert.Equal("Document", result.metadataObjects[1].xmlName);
            Assert.Equal("documents", result.metadataObjects[1].directoryName);
            Assert.True(result.metadataObjects[1].inFolder);
            // Missing childXmlNames give an empty array, not null.
            Assert.Empty(result.metadataObjects[1].childXmlNames);
            // FindNodes searches the whole text by local name, so Single here checks that the
            // first valueTypes does not also collect the fields of the second.
            Assert.Equal("Name", Assert.IsType<ValueTypeComparison>(Assert.Single(result.valueTypes[0].valueTypeFields)).fieldName);
            Assert.Equal(1, ((ValueTypeComparison)result.valueTypes[0].valueTypeFields[0]).minOccurs);
            Assert.Equal(new[] { "Label", "Type" }, Array.ConvertAll(result.valueTypes[1].valueTypeFields, f => ((ValueTypeComparison)f).fieldName));
            Assert.True(((ValueTypeComparison)result.valueTypes[1].valueTypeFields[1]).isNameField);

            // Empty text gives a null metadataObjects array, unlike the empty childXmlNames array
            // above.
            Assert.Null(DescribeMetadataResult.Load("").metadataObjects);
        }

        [Fact]
        public void RetrieveResultAndScontrolHoldTheirValues()
        {
            RetrieveResult retrieved = RetrieveResult.Load(
                "<RetrieveResult xmlns='" + Ns + "'><zipFile>" + Convert.ToBase64String(Encoding.ASCII.GetBytes("PK zip")) + "</zipFile></RetrieveResult>");
            Assert.Equal("PK zip", Encoding.ASCII.GetString(retrieved.zipFile));

            Scontrol control = Scontrol.Load("<Scontrol xmlns='" + Ns + "'><fullName>Map</fullName><encodingKey>ISO-8859-1</encodingKey></Scontrol>");
            Assert.Equal("Map", control.fullName);
            // "ISO-8859-1" becomes Key.ISO88591, the way MetadataBase.ConvertTo treats enums:
            // hyphens are removed and the name is parsed ignoring case.
            Assert.Equal(Key.ISO88591, control.encodingKey);
            // A missing encodingKey stays null, as ConvertTo gives for blank text.
            Assert.Null(Scontrol.Load("<Scontrol xmlns='" + Ns + "'/>").encodingKey);
        }
    }
}
