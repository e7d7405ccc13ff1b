/*
 * Orders PointIndex entries by the X, Y or Z coordinate of the point each one indexes in a shared
 * array, so the methods can act as comparison delegates when sorting indices along one axis.
 */
using devDept.Geometry;

#pragma warning disable

internal sealed class PointIndexComparer
{
	private Point3D[] points;
	public PointIndexComparer(Point3D[] points)
	{
		// The array is kept by reference, so later edits to it change the ordering.
		this.points = points;
	}

	public int CompareByX(PointIndex first, PointIndex second)
	{
		// Returns 1, -1 or 0. A NaN coordinate makes both tests false, so it compares as equal.
		if (points[first.Index].X > points[second.Index].X)
		{
			return 1;
		}
		if (points[first.Index].X < points[second.Index].X)
		{
			return -1;
		}
		return 0;
	}

	public int CompareByY(PointIndex first, PointIndex second)
	{
		if (points[first.Index].Y > points[second.Index].Y)
		{
			return 1;
		}
		if (points[first.Index].Y < points[second.Index].Y)
		{
			return -1;
		}
		return 0;
	}

	public int CompareByZ(PointIndex first, PointIndex second)
	{
		if (points[first.Index].Z > points[second.Index].Z)
		{
			return 1;
		}
		if (points[first.Index].Z < points[second.Index].Z)
		{
			return -1;
		}
		return 0;
	}
}
