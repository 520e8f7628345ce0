/*
 * An exception that describes where BDT data failed, with an XML node, a location and a count. Two
 * constructors reduce the navigator's OuterXml to its opening tag, and the third stores the node
 * string as given. The Message override joins the base message with these values, adding each one
 * only when it is set.
 */
using System;
using UnversionedData;
using ECMPlugin.Views.Interfaces;
using System.Xml.XPath;
using Common.Static;
using Common;
using Common.DataType;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Xml;

namespace UnversionedData.BDT
{
    [Serializable()]
    public class BDTInformationException : System.Exception
    {
        /// <summary>
        /// Usually only the first tag, so "&lt;Item a=\"1\"&gt;&lt;Sub/&gt;&lt;/Item&gt;" is stored
        /// as "&lt;Item a=\"1\"&gt;".
        /// </summary>
        private string m_XMLNode;
        private int m_Location;
        private int m_Count;

        public BDTInformationException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
        /// <summary>
        /// The base message and the inner exception both come from e, so e must not be null.
        /// </summary>
        public BDTInformationException(String Message, System.Exception e, System.Xml.XPath.XPathNavigator XMLNode, int Location, int Count) : base(e.Message, e)
        {
            m_XMLNode = string.Empty;
            if (XMLNode != null)
            {
                string Node = XMLNode.OuterXml;
                // Cuts the text after the first '>'; if there is none, the whole OuterXml is kept.
                for (int index = 0; index < Node.Length; index++)
                {
                    if (Node[index] == '>')
                    {
                        Node = Node.Substring(0, index + 1);
                        break;
                    }
                }
                this.m_XMLNode = Node;
            }
            this.m_Location = Location;
            this.m_Count = Count;
        }
        public BDTInformationException(String Message, System.Xml.XPath.XPathNavigator XMLNode, int Location, int Count) : base(Message)
        {
            m_XMLNode = string.Empty;
            if (XMLNode != null)
            {
                String Node = XMLNode.OuterXml;
                for (int index = 0; index < Node.Length; index++)
                {
                    if (Node[index] == '>')
                    {
                        Node = Node.Substring(0, index + 1);
                        break;
                    }
                }
                this.m_XMLNode = Node;
            }

            this.m_Location = Location;
            this.m_Count = Count;
        }

        /// <summary>
        /// Calls the parameterless base constructor, so base.Message is the default Exception text.
        /// </summary>
        public BDTInformationException(String XMLNode, int Location, int Count)
        {
            this.m_XMLNode = XMLNode;
            this.m_Location = Location;
            this.m_Count = Count;
        }
        public override string Message
        {
            get
            {
                String Message = string.Empty;

                // The base message is followed by a line break only when it is not blank.
                if (base.Message.Trim() != string.Empty)
                {
                    Message = Message + base.Message + "\r\n";
                }

                if (this.m_XMLNode != null && this.m_XMLNode.Trim() != string.Empty)
                {
                    Message = Message + "At Node: " + this.m_XMLNode;
                }
                // Location is shown when it is zero or more, but Count only when it is above zero.
                // For example, "Bad value" with node "<Field>", Location 3 and Count 0 gives "Bad
                // value\r\nAt Node: <Field>(3)".
                if (this.m_Location >= 0)
                {
                    Message = Message + "(" + this.m_Location.ToString() + ")";
                }
                if (this.m_Count > 0)
                {
                    Message = Message + "(" + this.m_Count.ToString() + ")";
                }      

                return Message;
            }
        }
    }
}
