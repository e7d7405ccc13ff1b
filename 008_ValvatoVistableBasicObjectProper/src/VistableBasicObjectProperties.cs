/*
 * Reads and writes a Visio shape's position, size and display flags through its ShapeSheet cells.
 * visTablePosition wraps one shape and gives its pin position in millimetres, converting to and
 * from internal units on every get and set. VistableBasicObjectProperties has static width and
 * height accessors that work in raw internal units. Its instance properties read named user cells
 * through ReadUserCellContent and turn the text into an integer or a flag. Every user-cell read is
 * inside a try block, so a missing or unparsable value gives a fixed fallback instead of an
 * exception.
 */
using System;
using Microsoft.VisualBasic;
namespace Valvato.Vistable.BasicObjectProperties
{
	public partial class visTablePosition : IvisTablePosition
	{
		/// <summary>
		/// Nothing checks this for null, so a null shape only fails with a NullReferenceException
		/// when PinX or PinY is first used.
		/// </summary>
		private Microsoft.Office.Interop.Visio.Shape _shp;
		public visTablePosition(Microsoft.Office.Interop.Visio.Shape shp)
		{
			_shp = shp;
		}

		public double PinX
		{
			// The cell value is read in internal units and converted to millimetres, so callers
			// never see internal units here.
			get { return Valvato.Core.Units.InternalToMm(_shp.get_CellsSRC(1, 1, 0).ResultIU); }
			// The setter converts millimetres back before writing, so a value set through PinX
			// reads back in the same unit.
			set { _shp.get_CellsSRC(1, 1, 0).ResultIU = Valvato.Core.Units.MmToInternal(value); }
		}

		public double PinY
		{
			get { return Valvato.Core.Units.InternalToMm(_shp.get_CellsSRC(1, 1, 1).ResultIU); }
			set { _shp.get_CellsSRC(1, 1, 1).ResultIU = Valvato.Core.Units.MmToInternal(value); }
		}
	}
	public class VistableBasicObjectProperties
	{
		Microsoft.Office.Interop.Visio.Shape _VisioShape;
		
		public VistableBasicObjectProperties(Microsoft.Office.Interop.Visio.Shape value)
		{
			VisioShape = value;
		}
		
		/// <summary>
		/// Every instance property reads from whatever shape this holds at the moment of the call,
		/// so replacing it switches all later reads to the new shape.
		/// </summary>
		internal Microsoft.Office.Interop.Visio.Shape VisioShape
		{
			get{ return _VisioShape;}
			set{ _VisioShape = value;}
		}

		/// <summary>
		/// The shape's Width cell in internal units (inches); SetWidthVisio writes it.
		/// </summary>
		public static double WidthVisio(Microsoft.Office.Interop.Visio.Shape shp)
		{
			// Unlike visTablePosition, there is no conversion to millimetres here, so callers
			// mixing the two must convert themselves.
			return shp.get_CellsSRC((short)Microsoft.Office.Interop.Visio.VisSectionIndices.visSectionObject, (short)Microsoft.Office.Interop.Visio.VisRowIndices.visRowXFormOut, (short)Microsoft.Office.Interop.Visio.VisCellIndices.visXFormWidth).ResultIU;
		}

		public static void SetWidthVisio(Microsoft.Office.Interop.Visio.Shape shp, double value)
		{
			shp.get_CellsSRC((short)Microsoft.Office.Interop.Visio.VisSectionIndices.visSectionObject, (short)Microsoft.Office.Interop.Visio.VisRowIndices.visRowXFormOut, (short)Microsoft.Office.Interop.Visio.VisCellIndices.visXFormWidth).ResultIU = value;
		}

		/// <summary>
		/// The shape's Height cell in internal units (inches); SetHeightVisio writes it.
		/// </summary>
		public static double HeightVisio(Microsoft.Office.Interop.Visio.Shape shp)
		{
			return shp.get_CellsSRC((short)Microsoft.Office.Interop.Visio.VisSectionIndices.visSectionObject, (short)Microsoft.Office.Interop.Visio.VisRowIndices.visRowXFormOut, (short)Microsoft.Office.Interop.Visio.VisCellIndices.visXFormHeight).ResultIU;
		}

		public static void SetHeightVisio(Microsoft.Office.Interop.Visio.Shape shp, double value)
		{
			shp.get_CellsSRC((short)Microsoft.Office.Interop.Visio.VisSectionIndices.visSectionObject, (short)Microsoft.Office.Interop.Visio.VisRowIndices.visRowXFormOut, (short)Microsoft.Office.Interop.Visio.VisCellIndices.visXFormHeight).ResultIU = value;
		}
		#region Custom General Properties

		public int zHeight
		{
			get
			{
				int rValue = 0;
				try
				{
					// Double quotes are stripped and a comma becomes a dot, so "12,6" parses as
					// 12.6 under the invariant culture and rounds to 13. Math.Round rounds halves
					// to even, so 12.5 gives 12. The checked cast throws for values outside the
					// int range.
					rValue = checked((int) System.Math.Round(float.Parse(Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Vistable.TypeLibrary.UserCellNames.UserCellName(Vistable.TypeLibrary.UserCellNames.UserCells.height), false, "0").Replace("\"", "").Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)));

				}
				catch (Exception)
				{
					// Any parse or overflow failure returns 1000, not the "0" passed in as the
					// fallback text.
					rValue = 1000;
				}
				return rValue;
			}
		}

        #region Special Layout Properties

        public bool IsTransparent
        {
            get
            {
                bool rValue = false;
                try {
                    // Quotes are not stripped here, so a stored value of "1" with its quote marks
                    // fails Convert.ToInt16 and gives false. Any nonzero integer gives true.
                    rValue = Convert.ToBoolean(Convert.ToInt16(Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Vistable.TypeLibrary.UserCellNames.UserCellName(Vistable.TypeLibrary.UserCellNames.UserCells.show_transparent), false, "1")));
                }
                catch (Exception ex) { }
                return rValue;
            }
        }

        #endregion
        public bool IsCollisionObject
		{
			get
			{
				bool rValue;
                try {
                    // Quotes are stripped first, so a quoted "1" still parses to true. Non-integer
                    // text such as "1.0" throws and gives false.
                    rValue = Convert.ToBoolean(Convert.ToInt16(Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.is_collision_object), true, "0").Replace("\"", "")));
                }
                catch (Exception ex) {
                    rValue = false;
                }
                return rValue;
			}
		}
        #region Label Field Visiblity - for areal obejcts
        public bool CaptionVisible
        {
            get
            {
                bool rValue;
                try {
                    // A failed read or parse gives false, even though the fallback text passed in
                    // is "1".
                    rValue =Convert.ToBoolean(Convert.ToInt16(Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.show_title), false, "1")));
                }
                catch (Exception ex) {
                    rValue = false;
                }
                return rValue;
            }
        }
        public bool AreaTxtVisible
        {
            get
            {
                bool rValue = false;
                try {
                    // Quotes are not stripped, so only bare integer text parses. Any other text
                    // leaves the initial false.
                    rValue = Convert.ToBoolean(Convert.ToInt16((Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.AreaTextVisible), false, "0"))));
                }
                catch (Exception ex) { }
                return rValue;
            }
        }
        #endregion

        #region Flow Object
        public bool IsFlowObject
        {
            get
            {
                bool rValue;
                try {
                    // The cell is looked up anywhere the flag allows, including inherited cells.
                    // When it is absent, false is returned at once and the value read below is
                    // skipped. If this check throws, the exception is swallowed and the read still
                    // runs.
                    if (VisioShape.get_CellExists("User." + Vistable.TypeLibrary.UserCellNames.UserCellName(Vistable.TypeLibrary.UserCellNames.UserCells.is_flow_object), (short)Microsoft.Office.Interop.Visio.VisExistsFlags.visExistsAnywhere) == 0) {
                        try {
                            return false;
                        }
                        catch (Exception ex) {
                        }
                    }
                }
                catch (Exception ex) {
                }
                
                try {
                    // This read runs only when the cell exists or the existence check failed.
                    // Quotes are stripped as in IsCollisionObject.
                    rValue = System.Convert.ToBoolean(System.Convert.ToInt16(Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.is_flow_object), true, "0").Replace("\"", "")));
                }
                catch (Exception ex) {
                    rValue = false;
                }
                return rValue;
            }
        }
        #endregion
        #region Graphics

        public bool ShadowVisible
        {
            get
            {
                bool rValue;
                try {
                    //'if there is no Shadow Formula then ther shadow should be visible
                    rValue = System.Convert.ToBoolean(System.Convert.ToInt16(Valvato.Vistable.Visio.Shape.ReadUserCellContent(VisioShape, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.Shadow), false, "1")));
                }
                catch (Exception ex) {
                    // Text that is present but not an integer gives false, so the shadow is hidden
                    // rather than shown.
                    rValue = false;
                }
                return rValue;
            }
        }

        #endregion
    }
	#endregion
    /// <summary>
    /// PinX and PinY are in millimetres, as visTablePosition converts them on each access.
    /// </summary>
    public interface IvisTablePosition
	{
        double PinX { get; set; }
        double PinY { get; set; }
	}
}
