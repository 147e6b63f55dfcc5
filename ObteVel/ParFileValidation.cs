/*
 * Checks an XML file against an XSD schema and returns whether it conforms. The XML is loaded with
 * DTD processing prohibited and no resolver, then validated with a handler that prints each
 * message and clears the flag.
 */
using System;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;

namespace ObteVel
{
    internal class ParFileValidation
    {
        private readonly string _schemaFile;
        private readonly string _xmlFileToValidate;

        public ParFileValidation(string schemaFile, string xmlFileToValidate)
        {
            _schemaFile = schemaFile;
            _xmlFileToValidate = xmlFileToValidate;

        }

        public bool IsValid()
        {
            bool bIsValid = true;
           
            XDocument xDocument;
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
            using (XmlReader reader = XmlReader.Create(_xmlFileToValidate, settings))
            {
                xDocument = XDocument.Load(reader);
            }

            // The schema set.
            var schemas = new XmlSchemaSet();
            schemas.Add("", _schemaFile);

            // Because a handler is supplied, schema errors are printed here rather than thrown,
            // but file or parse failures in the load above still throw out of IsValid.
            xDocument.Validate(schemas, (o, e) =>
                     {
                         Console.WriteLine("{0}", e.Message);
                         bIsValid = false;
                     });

            return bIsValid;
        }

    }
}
