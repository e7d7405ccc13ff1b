/*
 * Reads the attribute XML stored in a user cell of a Visio shape and turns it into a list of
 * layout attributes. The cell text is read, one surrounding quote is stripped from each end, and
 * the rest is loaded into an AttributeXmlBuilder whose root children are converted in order. A
 * null shape, a failed read or empty text gives an empty list.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Valvato.Vistable.TypeLibrary.Primitives;

namespace Valvato.Vistable.ObjectAttribute
{
    public class XmlAttributesUtils
    {
        public XmlAttributesUtils()
        {
        }

        public static List<ILayoutObjectAttribute> GetXmlAttributes(Microsoft.Office.Interop.Visio.Shape shape)
        {
            List<ILayoutObjectAttribute> attributes = new List<ILayoutObjectAttribute>();
            string attributeXml = "";
            if (shape != null)
            {
                try
                {
                    attributeXml = Valvato.Vistable.Visio.Shape.ReadUserCellContent(shape,
                                                    Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(
                                                    Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.ATTRIBUTEXML));
                }
                catch (Exception)
                {
                    // A failed cell read is treated like an empty cell, so the method returns an
                    // empty list instead of throwing.
                    attributeXml = "";
                }

                if (attributeXml.Length > 0)
                {
                    // remove first and last quote
                    if (Strings.Left(attributeXml, 1) == "\"")
                    {
                        // Only one character is removed at each end, so a cell holding "<r/>" with
                        // its quotes becomes <r/>.
                        attributeXml = Strings.Right(attributeXml, checked(Strings.Len(attributeXml) - 1));
                    }

                    // If the text was a single quote, it is now empty, so the closing-quote step
                    // is skipped.
                    if (attributeXml.Length > 0)
                    {
                        if (Strings.Right(attributeXml, 1) == "\"")
                        {
                            attributeXml = Strings.Left(attributeXml, checked(Strings.Len(attributeXml) - 1));
                        }
                    }
                }

                if (attributeXml.Length > 0)
                {
                    AttributeXmlBuilder objAttributeXmlBuilder = new AttributeXmlBuilder();
                    objAttributeXmlBuilder.Init();
                    objAttributeXmlBuilder.Content = attributeXml;

                    int iCounter;
                    int iCountElements = objAttributeXmlBuilder.NumberOfElements();

                    // Runs from 1 up to and including the element count, because
                    // AttributeFromIndex takes 1-based indexes.
                    for (iCounter = 1; iCounter <= iCountElements; iCounter++)
                    {
                        attributes.Add(objAttributeXmlBuilder.AttributeFromIndex(iCounter));
                    }
                }
            }
            return attributes;
        }
    }
}
