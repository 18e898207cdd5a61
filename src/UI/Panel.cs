/*
 * A UIElement with a roundedCorners flag; it updates and draws through UIElement's defaults.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using ShapeUtils;

namespace Fish.UI
{
    internal class Panel : UIElement
    {
        public bool roundedCorners;

        public Panel() { }
    }
}
