/*
 * Delegate for handlers that receive the sender and a ColorChangedEventArgs instance.
 */
namespace DravoRa
{
    public delegate void ColorChangedEventHandler(
        object sender, ColorChangedEventArgs e);
}
