/*
 * Declares seventeen static Image fields and one static Icon field, with a private constructor so
 * the class cannot be instantiated from outside.
 */
using System.Drawing;

internal sealed partial class ResourceImages
{

	private static Image image1;

	private static Image image2;

	private static Image image3;

	private static Image image4;

	private static Image image5;

	private static Image image6;

	private static Image image7;

	private static Image image8;

	private static Image image9;

	private static Image image10;

	private static Image image11;

	private static Image image12;

	private static Image image13;

	private static Image image14;

	private static Image image15;

	/// <summary>
	/// The only Icon-typed field, placed between image15 and image16.
	/// </summary>
	private static Icon icon1;

	private static Image image16;

	private static Image image17;

	/// <summary>
	/// Empty and private, so the class's state lives only in its static fields.
	/// </summary>
	private ResourceImages()
	{
	}
}
