/*
 * Holds two Point3D corners, min and max, which the constructor stores through the setters and the
 * getters return as stored.
 */
namespace devDept.Eyeshot.Entities
{
internal sealed class Box3D
{
public Box3D(devDept.Geometry.Point3D min, devDept.Geometry.Point3D max)
{
// Construction goes through the setters, so a change made to SetMin or SetMax also applies here.
this.SetMin(min);
this.SetMax(max);
}
public devDept.Geometry.Point3D GetMin()
{
return this.min;
}
public void SetMin(devDept.Geometry.Point3D min)
{
this.min = min;
}
public devDept.Geometry.Point3D GetMax()
{
return this.max;
}
public void SetMax(devDept.Geometry.Point3D max)
{
this.max = max;
}
private devDept.Geometry.Point3D min;
private devDept.Geometry.Point3D max;
}
}
