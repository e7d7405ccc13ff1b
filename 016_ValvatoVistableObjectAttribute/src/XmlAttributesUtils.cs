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

        /// <summary>
        /// Returns an empty list, never null, when the shape is null, the cell cannot be read or
        /// its content is empty.
        /// </summary>
        public static List<ILayoutObjectAttribute> GetXmlAttributes(Microsoft.Office.Interop.Visio.Shape shape)
        {
            List<ILayoutObjectAttribute> AttList = new List<ILayoutObjectAttribute>();
            string aryContent = "";
            if (shape != null)
            {
                try
                {
                    aryContent = Valvato.Vistable.Visio.Shape.ReadUserCellContent(shape,
                                                    Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(
                                                    Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.ATTRIBUTEXML));
                }
                catch (Exception)
                {
                    aryContent = "";
                }

                if (aryContent.Length > 0)
                {
                    // remove first and last quote
                    if (Strings.Left(aryContent, 1) == "\"")
                    {
                        aryContent = Strings.Right(aryContent, checked(Strings.Len(aryContent) - 1));
                    }

                    // Re-checked because a lone quote becomes empty after the first strip.
                    if (aryContent.Length > 0)
                    {
                        if (Strings.Right(aryContent, 1) == "\"")
                        {
                            aryContent = Strings.Left(aryContent, checked(Strings.Len(aryContent) - 1));
                        }
                    }
                }

                if (aryContent.Length > 0)
                {
                    AttributeXmlBuilder objAttributeXmlBuilder = new AttributeXmlBuilder();
                    objAttributeXmlBuilder.Init();
                    objAttributeXmlBuilder.Content = aryContent;

                    int iCounter;
                    int iCountElements = objAttributeXmlBuilder.NumberOfElements();

                    // Runs from 1 to match the one-based index of AttributeFromIndex.
                    for (iCounter = 1; iCounter <= iCountElements; iCounter++)
                    {
                        // The cast assumes AttributeFromIndex always creates the
                        // Structures.Attribute type, which the builder does.
                        Valvato.Vistable.TypeLibrary.Structures.Attribute objAtt = (Valvato.Vistable.TypeLibrary.Structures.Attribute)objAttributeXmlBuilder.AttributeFromIndex(iCounter);
                        AttList.Add(objAtt);
                    }
                }
            }
            return AttList;
        }
    }
}
