using System;
using System.Drawing;

namespace DravoRa
{
    /// <summary>
    /// Carries the newly selected colour to a ColorChangedEventHandler.
    /// </summary>
    public class ColorChangedEventArgs : EventArgs
    {
        private Color m_Color;

        public ColorChangedEventArgs(Color color)
        {
            m_Color = color;
        }

        public Color Color
        {
            get { return m_Color; }
        }
    }
}
