/*
 * Holds one histogram bucket, a 16-bit range and an 8-bit occurrence count, and converts lists of
 * them to and from XML shaped as Histogram/Data with Occurrence and Range children.
 * TransformHistogramDataToXML writes exactly the element names that TransformXMLToHistogramData
 * reads, so the output of one parses back with the other. The parser reports success as a flag but
 * may still return a partly filled list. A convenience overload drops that flag.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable()]
    public class CEventHistogramDataV1 : IEventHistogramDataV1, VersionedDataInterfaceV1<IEventHistogramDataV1>
    {
        private UInt16 m_Range;
        private byte m_Occurrence;

        #region Public Methods
        public CEventHistogramDataV1(UInt16 Range, byte Occurrence)
        {
            m_Range = Range;
            m_Occurrence = Occurrence;
        }

        public CEventHistogramDataV1(CEventHistogramDataV1 ToCopy)
        {
            this.Copy((IEventHistogramDataV1)ToCopy);
        }

        public static bool TransformXMLToHistogramData(string XML, out List<IEventHistogramDataV1> HistList)
        {
            bool bSuccess = true;
            HistList = new List<IEventHistogramDataV1>();

            IEventHistogramDataV1 Data = null;
            byte bTemp = 0;
            UInt16 usTemp = 0;
            bool bAdd = false;
            bool bRange = false;

            try
            {
                XmlDocument Doc = new XmlDocument();
                // Clearing the resolver keeps LoadXml from fetching external DTDs or entities that
                // the document refers to.
                Doc.XmlResolver = null;
                Doc.LoadXml(XML);

                // Matches every Data element whose parent is a Histogram element anywhere in the
                // document. With no matches the method returns true and an empty list.
                foreach (XmlNode XMLData in Doc.SelectNodes("//Histogram/Data"))
                {
                    Data = new CEventHistogramDataV1(0, 0);
                    bAdd = false;
                    bRange = false;

                    // Children are matched by exact, case-sensitive name, and other children are
                    // ignored. A repeated child overwrites the earlier value. A value that fails
                    // to parse, such as 300 for the byte Occurrence, leaves its flag unset.
                    foreach (XmlNode XMLData2 in XMLData.ChildNodes)
                    {
                        if (XMLData2.Name == "Occurrence")
                        {
                            if (Byte.TryParse(XMLData2.InnerText, out bTemp))
                            {
                                Data.Occurrence = bTemp;
                                bAdd = true;
                            }
                        }
                        else if (XMLData2.Name == "Range")
                        {
                            if (UInt16.TryParse(XMLData2.InnerText, out usTemp))
                            {
                                Data.Range = usTemp;
                                bRange = true;
                            }
                        }
                    }

                    // Each Data element needs both values. The first incomplete one stops parsing
                    // with false, but entries already added stay: three Data nodes with the second
                    // missing Range give one entry and false.
                    if (!bAdd || !bRange)
                    {
                        bSuccess = false;
                        break;
                    }
                    
                    HistList.Add(Data);
                }                
            }
            catch (XmlException)
            {
                // The XmlException comes from LoadXml, which runs before the loop, so a malformed
                // document yields an empty list and false.
                bSuccess = false;                
            }

            return bSuccess;
        }

        public static List<IEventHistogramDataV1> TransformXMLToHistogramData(string XML)
        {
            List<IEventHistogramDataV1> TempList;
            // The success flag is discarded, so an empty or partial list cannot be told apart from
            // a full parse.
            TransformXMLToHistogramData(XML, out TempList);

            return TempList;
        }

        public static string TransformHistogramDataToXML(List<IEventHistogramDataV1> Histograms)
        {
            string XML = string.Empty;

            if (Histograms == null)
                throw new ArgumentNullException("List<IEventHistogramDataV1> Histograms");

            XmlDocument Doc = new XmlDocument();
            // For one entry with Range 10 and Occurrence 3, the result is the declaration followed
            // by <Histogram><Data><Occurrence>3</Occurrence><Range>10</Range></Data></Histogram>.
            Doc.AppendChild(Doc.CreateXmlDeclaration("1.0", "utf-8", null));

            XmlNode Parent, SetNode;
            XmlElement Element = Doc.CreateElement("Histogram");
            Parent = Doc.AppendChild(Element);

            // Entries must be non-null; a null one throws NullReferenceException and no string is
            // returned.
            foreach (IEventHistogramDataV1 HistData in Histograms)
            {
                SetNode = Parent.AppendChild(Doc.CreateElement("Data"));

                Element = Doc.CreateElement("Occurrence");
                Element.InnerText = HistData.Occurrence.ToString();
                SetNode.AppendChild(Element);

                Element = Doc.CreateElement("Range");
                Element.InnerText = HistData.Range.ToString();
                SetNode.AppendChild(Element);
            }

            XML = Doc.OuterXml;

            return XML;
        }

        #endregion //Public Methods

        #region VersionedDataInterfaceV1 Members

        #region Copy
        public void Copy(out IEventHistogramDataV1 ToCopy)
        {
            ToCopy = new CEventHistogramDataV1(this);
        }

        public void Copy(IEventHistogramDataV1 ToCopy)
        {
            m_Range = ToCopy.Range;
            m_Occurrence = ToCopy.Occurrence;
        }

        #endregion //Copy

        #endregion VersionedDataInterfaceV1 Members

        #region IEventHistogramDataV1 Members

        public UInt16 Range
        {
            get
            {
                return m_Range;
            }
            set
            {
                m_Range = value;
            }
        }

        public byte Occurrence
        {
            get
            {
                return m_Occurrence;
            }
            set
            {
                m_Occurrence = value;
            }
        }

        #endregion


    }
}
