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

        /// <summary>
        /// Reads the user cell User.cellName of a shape.
        /// </summary>
        /// <param name="shp">The Visio Shape referenced.</param>
        /// <param name="cellName">The user cell's name without "User.".</param>
        /// <param name="readFormula">True to read the formula instead of the result.</param>
        /// <param name="resultOnError">Returned when the cell does not exist.</param>
        /// <param name="universalSyntax">True to use the universal names and formulas.</param>
        /// <returns>The cell's result as text, or its formula.</returns>
        public static string ReadUserCellContent(Visio.Shape shp, string cellName, bool readFormula = false,
            string resultOnError = "", bool universalSyntax = false)
        {
            string name = "User." + cellName;
            if (shp.get_CellExists(name, (short)Visio.VisExistsFlags.visExistsAnywhere) == 0)
            {
                return resultOnError;
            }

            Visio.Cell cell = universalSyntax ? shp.get_CellsU(name) : shp.get_Cells(name);
            if (readFormula)
            {
                return universalSyntax ? cell.FormulaU : cell.Formula;
            }

            return universalSyntax ? cell.get_ResultStrU(Visio.VisUnitCodes.visNoCast) : cell.get_ResultStr(Visio.VisUnitCodes.visNoCast);
        }

        /// <summary>
        /// Writes the user cell User.cellName of a shape, adding the row when it is missing.
        /// </summary>
        /// <param name="shp">The Visio Shape referenced.</param>
        /// <param name="cellName">The user cell's name without "User.".</param>
        /// <param name="writeFormula">True to write value as a formula, false to write it as a string.</param>
        /// <param name="value">The formula or text to write.</param>
        /// <param name="formulaForce">True to write even into a guarded cell.</param>
        /// <param name="universalSyntax">True to use the universal names and formulas.</param>
        /// <returns>True when the cell was written.</returns>
        public static bool WriteUserCellContent(Visio.Shape shp, string cellName, bool writeFormula, string value,
            bool formulaForce = false, bool universalSyntax = false)
        {
            string name = "User." + cellName;
            if (shp.get_CellExists(name, (short)Visio.VisExistsFlags.visExistsAnywhere) == 0)
            {
                try
                {
                    shp.AddNamedRow((short)Visio.VisSectionIndices.visSectionUser, cellName, 0);
                }
                catch (Exception e)
                {
                    throw new CellAddException("Cannot add the cell " + name, e);
                }
            }

            try
            {
                Visio.Cell cell = universalSyntax ? shp.get_CellsU(name) : shp.get_Cells(name);
                string formula = writeFormula ? value : "\"" + (value ?? "").Replace("\"", "\"\"") + "\"";
                if (formulaForce)
                {
                    if (universalSyntax) cell.FormulaForceU = formula; else cell.FormulaForce = formula;
                }
                else
                {
                    if (universalSyntax) cell.FormulaU = formula; else cell.Formula = formula;
                }
            }
            catch (Exception e)
            {
                throw new CellWriteException("Cannot write the cell " + name, e);
            }

            return true;
        }
    }
}
