/*
 * Declares a callback type that receives a height and a width.
 */
namespace paintWindow
{
    public delegate void PassDimensionHandler(int Height, int Width);
}
