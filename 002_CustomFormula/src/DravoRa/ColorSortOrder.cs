/*
 * Lists six sort keys for colors; Unsorted is the last value, numbered 5.
 */
namespace DravoRa
{
    public enum ColorSortOrder
    {
        Name,
        Brightness,
        Hue,
        Saturation,
        Distance,
        Unsorted
    };
}
