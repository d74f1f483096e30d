/*
 * Names the three color sets: System, Web and Custom.
 */
namespace DravoRa
{
    public enum ColorSet
    {
        System,
        Web,
        Custom
    };
}
