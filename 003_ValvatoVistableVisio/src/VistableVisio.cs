using System;

namespace Valvato.Vistable.Visio
{
    using Visio = Microsoft.Office.Interop.Visio;

    /// <summary>
    /// The exception that is thrown when an issue occurs while adding a cell
    /// to a section of a Visio shape.
    /// </summary>
    public class CellAddException : System.Exception
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public CellAddException() : base() { }

        /// <summary>
        /// Constructor taking an additional string variable to add to the
        /// exception message.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        public CellAddException(string message) : base(message) { }

        /// <summary>
        /// Constructor taking an additional string variable and another exception
        /// to nest within the current exception.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        /// <param name="InnerException">
        /// The exception to nest within this exception.
        /// </param>
        public CellAddException(string message, System.Exception InnerException)
            : base(message, InnerException) { }
    }

    /// <summary>
    /// The exception that is thrown when an issue occurs while writing to a
    /// cell in Visio.
    /// </summary>
    public class CellWriteException : System.Exception
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public CellWriteException() : base() { }

        /// <summary>
        /// Constructor taking an additional string variable to add to the
        /// exception message.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        public CellWriteException(string message) : base(message) { }

        /// <summary>
        /// Constructor taking an additional string variable and another exception
        /// to nest within the current exception.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        /// <param name="InnerException">
        /// The exception to nest within this exception.
        /// </param>
        public CellWriteException(string message, System.Exception InnerException)
            : base(message, InnerException) { }
    }

    /// <summary>
    /// The exception that is thrown when a Layer Missing issue occurs with
    /// Visio Vistable.
    /// </summary>
    public class LayerMissingException : System.Exception
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public LayerMissingException() : base() { }

        /// <summary>
        /// Constructor taking an additional string variable to add to the
        /// exception message.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        public LayerMissingException(string message) : base(message) { }

        /// <summary>
        /// Constructor taking an additional string variable and another exception
        /// to nest within the current exception.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        /// <param name="InnerException">
        /// The exception to nest within this exception.
        /// </param>
        public LayerMissingException(string message, System.Exception InnerException)
            : base(message, InnerException) { }
    }

    /// <summary>
    /// The exception that is thrown when an issue occurs while adding a shape
    /// to a layer in Visio.
    /// </summary>
    public class ShapeAddOnLayerException : System.Exception
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public ShapeAddOnLayerException() : base() { }

        /// <summary>
        /// Constructor taking an additional string variable to add to the
        /// exception message.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        public ShapeAddOnLayerException(string message) : base(message) { }

        /// <summary>
        /// Constructor taking an additional string variable and another exception
        /// to nest within the current exception.
        /// </summary>
        /// <param name="message">
        /// The text to add to the exception message.
        /// </param>
        /// <param name="InnerException">
        /// The exception to nest within this exception.
        /// </param>
        public ShapeAddOnLayerException(string message, System.Exception InnerException)
            : base(message, InnerException) { }
    }
    
    /// <summary>
    /// Provides additional methods for accessing the shape properties in the
    /// Visio Shape class in Visio Vistable.
    /// </summary>
    public sealed class Shape
    {
        /// <summary>
        /// Private constructor preventing instantiation.
        /// </summary>
        private Shape()
        {
            
        }

        /// <summary>
        /// The width of the shape in Visio "inches", referencing the 
        /// width of the shape bounding box.
        /// </summary>
        /// <param name="shp">
        /// The Visio Shape referenced.
        /// </param>
        /// <returns>
        /// The width of the Visio Shape in inches.
        /// </returns>
        public static float Width(Visio.Shape shp)
        {
            // Returns 0 for a null shape or an unreadable cell, so a zero width may mean either a
            // real zero or a failed read.
            float returnVal;
            try
            {
                // ResultIU gives the Width cell in internal units, which are inches whatever the
                // document's display units; casting from double to float drops precision beyond
                // about seven significant digits.
                returnVal = (float)shp.get_CellsSRC((short)Visio.VisSectionIndices.visSectionObject,
                    (short)Visio.VisRowIndices.visRowXFormOut,
                    (short)Visio.VisCellIndices.visXFormWidth).ResultIU;
            }
            catch (Exception e)
            {
                // Every exception, including those from COM, is turned into 0 so that callers
                // never see an error from this method.
                returnVal = 0f;
            }

            return returnVal;
        }

        /// <summary>
        /// The height of the shape in Visio "inches", referencing the 
        /// height of the shape bounding box.
        /// </summary>
        /// <param name="shp">
        /// The Visio Shape referenced.
        /// </param>
        /// <returns>
        /// The height of the Visio Shape in inches.
        /// </returns>
        public static float Height(Visio.Shape shp)
        {
            // Works like Width; a null shape or failed read gives 0 and is indistinguishable from
            // a true zero height.
            float returnVal;
            try
            {
                // Reads the Height cell of the same XForm row as Width, also in inches, and
                // narrows the double to float in the same way.
                returnVal = (float)shp.get_CellsSRC((short)Visio.VisSectionIndices.visSectionObject,
                    (short)Visio.VisRowIndices.visRowXFormOut,
                    (short)Visio.VisCellIndices.visXFormHeight).ResultIU;
            }
            catch (Exception e)
            {
                // As in Width, every exception is caught and turned into 0.
                returnVal = 0f;
            }

            return returnVal;
        }
    }
}
