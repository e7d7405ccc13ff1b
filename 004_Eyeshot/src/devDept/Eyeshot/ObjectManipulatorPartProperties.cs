/*
 * Holds the color, visibility and selectability of one manipulator part. A custom type converter
 * handles it in designers, and two instances are equal when all three settings match.
 */
using System;
using System.ComponentModel;
using System.Drawing;

namespace devDept.Eyeshot
{
    /// <summary>
    /// Holder class for object properties used by ObjectManipulator.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(Converters.ObjectManipulatorPartPropertiesConverter))]
    public class ObjectManipulatorPartProperties
    {
        /// <summary>
        /// All three settings are fixed here but stay writable through their public setters
        /// afterwards.
        /// </summary>
        public ObjectManipulatorPartProperties(Color color, bool visible, bool selectable)
        {
            Color = color;
            Visible = visible;
            Selectable = selectable;
        }
        
        /// <summary>
        /// Hidden stops the designer from writing code for this property on its own.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Color Color { get; set; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Visible { get; set; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Selectable { get; set; }
        
        /// <summary>
        /// Color is compared with Color's == operator, so a named color and an ARGB-built color
        /// with the same components count as different.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            // The as-cast yields null for any other type, so a foreign object returns false
            // instead of throwing.
            ObjectManipulatorPartProperties objectManipulatorPartProperties = obj as ObjectManipulatorPartProperties;
            if (objectManipulatorPartProperties == null)
                return false;
            else
                return Visible == objectManipulatorPartProperties.Visible && Color == objectManipulatorPartProperties.Color && Selectable == objectManipulatorPartProperties.Selectable;
        }
    }
}
