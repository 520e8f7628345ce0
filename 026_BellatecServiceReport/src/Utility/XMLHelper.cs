using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Xsl;

namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// Builds the report XML element by element, converts XML with the XSL files of the Rptxml
	/// folder, and loads/saves XML documents.
	/// </summary>
	public class XMLHelper
	{
		public static XmlElement AddDocumentElement2XmlDoc(ref XmlDocument doc, string name)
		{
			XmlElement root = doc.CreateElement(name);
			doc.AppendChild(root);
			return root;
		}

		public static XmlElement AddElement2XmlDocumentElement(ref XmlDocument doc, string name)
		{
			XmlElement elem = doc.CreateElement(name);
			doc.DocumentElement.AppendChild(elem);
			return elem;
		}

		public static XmlElement AddElement2XmlDocumentElement(ref XmlDocument doc, string name, string value)
		{
			XmlElement elem = AddElement2XmlDocumentElement(ref doc, name);
			elem.InnerText = value;
			return elem;
		}

		public static XmlElement AddChildElement2XmlElement(ref XmlElement parent, string name)
		{
			XmlElement elem = parent.OwnerDocument.CreateElement(name);
			parent.AppendChild(elem);
			return elem;
		}

		public static XmlElement AddChildElement2XmlElement(ref XmlElement parent, string name, string value)
		{
			XmlElement elem = AddChildElement2XmlElement(ref parent, name);
			elem.InnerText = value;
			return elem;
		}

		/// <summary>
		/// Adds a child whose content is the given XML fragment, not text.
		/// </summary>
		public static XmlElement AddXmlChildElement2XmlElement(ref XmlElement parent, string name, string xml)
		{
			XmlElement elem = AddChildElement2XmlElement(ref parent, name);
			elem.InnerXml = xml;
			return elem;
		}

		/// <summary>
		/// Escapes text for use inside XML markup (element text or attribute values).
		/// </summary>
		public static string PrepareXMLData(string data)
		{
			if (data == null) return String.Empty;
			return data.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;").Replace("'", "&apos;");
		}

		public static void ConvertXMLFromFile(string xmlFile, string xslFile, string outFile)
		{
			XmlDocument doc = GetXMLDocFromFile(xmlFile);
			Transform(doc, xslFile, outFile);
		}

		public static void ConvertXMLFromString(string xmlText, string xslFile, string outFile)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(xmlText);
			Transform(doc, xslFile, outFile);
		}

		private static void Transform(XmlDocument doc, string xslFile, string outFile)
		{
			XslCompiledTransform xslt = new XslCompiledTransform();
			// The print style sheets read the label file named in the report through document().
			xslt.Load(xslFile, new XsltSettings(true, false), new XmlUrlResolver());
			using (XmlWriter writer = XmlWriter.Create(outFile, xslt.OutputSettings))
			{
				xslt.Transform(doc, null, writer, new XmlUrlResolver());
			}
		}

		public static XmlDocument GetXMLDocFromFile(string file)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(file);
			return doc;
		}

		public static void SaveXMLDocToFile(XmlDocument doc, string file, bool indent)
		{
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent = indent;
			settings.Encoding = new UTF8Encoding(false);
			using (XmlWriter writer = XmlWriter.Create(file, settings))
			{
				doc.Save(writer);
			}
		}
	}
}
