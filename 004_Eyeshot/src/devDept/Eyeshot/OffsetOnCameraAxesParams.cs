/*
 * Bundles a start and an end 2D point and a MinQ/MaxQ pair with the transformation and viewport
 * layout that TraversalParams keeps.
 */
using devDept.Geometry;

namespace devDept.Eyeshot
{
    public class OffsetOnCameraAxesParams : TraversalParams
    {
        public OffsetOnCameraAxesParams(Transformation transform, ViewportLayout viewportLayout, devDept.Geometry.Point2D m1, devDept.Geometry.Point2D m2) : base(transform, viewportLayout)
        {
            this.StartPoint = m1;
            this.EndPoint = m2;

            // MinQ starts at Point2D.MinValue and MaxQ at Point2D.MaxValue, the widest pair the
            // type offers, until a caller sets narrower values.
            MinQ = Point2D.MinValue;
            MaxQ = Point2D.MaxValue;
        }

        Point2D m_StartPoint;
        public Point2D StartPoint
        {
            get => m_StartPoint;
            set => m_StartPoint = value;
        }

        Point2D m_EndPoint;
        public Point2D EndPoint
        {
            get => m_EndPoint;
            set => m_EndPoint = value;
        }

        Point2D m_MinQ;
        public Point2D MinQ
        {
            get => m_MinQ;
            set => m_MinQ = value;
        }

        Point2D m_MaxQ;
        public Point2D MaxQ
        {
            get => m_MaxQ;
            set => m_MaxQ = value;
        }
    }
}
