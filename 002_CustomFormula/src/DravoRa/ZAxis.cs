/*
 * The declared order gives red 0, blue 1 and green 2.
 */
namespace DravoRa
{
    public enum ZAxis
    {
        red,
        blue,
        green
    };
}
