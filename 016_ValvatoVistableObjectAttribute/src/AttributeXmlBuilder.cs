/*
 * Holds an XML document whose root element's children each describe one attribute, and turns one
 * child at a time into an ILayoutObjectAttribute. Callers call Init first, then set Content, then
 * use NumberOfElements to bound 1-based calls to AttributeFromIndex. Every member reads the
 * document field that Init creates, so the getters and AttributeFromIndex throw if used before
 * Init.
 */
using System;
using System.Xml;
using Valvato.Vistable.TypeLibrary;
using Valvato.Vistable.TypeLibrary.Primitives;
using Valvato.Vistable.TypeLibrary.Structures;

namespace Valvato.Vistable.ObjectAttribute
{
    public class AttributeXmlBuilder
    {
        private System.Xml.XmlDocument m_objDocument;
        private const string xmlHeader = "InternalElement";

        private const string xsString = "xs:string";

        private const string machineName = "Name";
        private const string attDataType = "AttributeDataType";

        private const string machineId = "GUID";
        private const string unitA = "Unit";
        private const string attA = "Attribute";

        private const string nameA = "Name";
        private const string valueA = "Value";

        public AttributeXmlBuilder()
        {
        }

        /// <summary>
        /// Replaces the document with a new empty one, so any earlier Content is dropped.
        /// </summary>
        public void Init()
        {
            m_objDocument = new System.Xml.XmlDocument();
        }

        public string Content
        {
            get
            {
                return m_objDocument.InnerXml;
            }
            set
            {
                // Null or empty input is ignored, and any exception while loading the XML is
                // caught, so this setter never throws and the caller gets no sign of a failed
                // load.
                if (!string.IsNullOrEmpty(value))
                {
                    try
                    {
                        m_objDocument.InnerXml = value;
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        public int NumberOfElements()
        {
            System.Xml.XmlElement rootElement = m_objDocument.DocumentElement;
            if (rootElement != null)
            {
                // Counts every child node of the root, so non-element children such as comments
                // are counted as well.
                return rootElement.ChildNodes.Count;
            }
            else
            {
                return 0;
            }
        }

        public ILayoutObjectAttribute AttributeFromIndex(int index)
        {
            System.Xml.XmlElement rootElement = m_objDocument.DocumentElement;
            if (rootElement != null)
            {
                ILayoutObjectAttribute objAttribute;
                objAttribute = new Valvato.Vistable.TypeLibrary.Structures.Attribute();
                // The index is 1-based, so index 1 reads child 0. The name is the child's first
                // XML attribute and the unit its second, taken by position and not by name, and
                // the value is the child's inner text. An index outside 1..NumberOfElements makes
                // Item return null and this line throws.
                objAttribute.Name = rootElement.ChildNodes.Item(checked(index - 1)).Attributes[0].InnerText;
                objAttribute.Value = rootElement.ChildNodes.Item(checked(index - 1)).InnerText;
                objAttribute.Unit = rootElement.ChildNodes.Item(checked(index - 1)).Attributes[1].InnerText;

                return objAttribute;
            }
            else
            {
                return new Valvato.Vistable.TypeLibrary.Structures.Attribute();
            }
        }
    }
}
