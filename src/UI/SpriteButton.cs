/*
 * A Button that, after the base Button drawing, queues a sprite over itself through
 * Game1.AddQueueSprite. It uses the toggled sprite when Toggled is set and a toggled sprite
 * exists, otherwise the untoggled one. The one-sprite constructor makes a plain button and the
 * two-sprite constructor makes a toggle button.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using ShapeUtils;

namespace Fish.UI
{
    internal class SpriteButton : Button
    {
        public Texture2D untoggledSprite;
        public Texture2D toggledSprite; //use null if a single sprite is desired
        public Color spriteColor = Color.White;
        public float spriteScale = 1f;

        public SpriteButton(Texture2D sprite) : base() 
        {
            untoggledSprite = sprite;
            toggleButton = false;
        }

        public SpriteButton(Texture2D _untoggledSprite, Texture2D _toggledSprite) : base()
        {
            untoggledSprite = _untoggledSprite;
            toggledSprite = _toggledSprite;
            toggleButton = true;
        }

        public override void Draw()
        {
            if (visible)
            {
                base.Draw();

                if (Toggled && toggledSprite != null)
                {
                    Game1.AddQueueSprite(new QueueSprite(toggledSprite, ScaledRectangle(), spriteColor));
                }
                //default to untoggled sprite in both situations
                else if (untoggledSprite != null)
                {
                    Game1.AddQueueSprite(new QueueSprite(untoggledSprite, ScaledRectangle(), spriteColor));
                }
            }
        }

        /// <summary>
        /// Shrinks or grows the rectangle by spriteScale around its center. For example, width 100
        /// at scale 0.5 gives width 50, and X moves right by 25.
        /// </summary>
        private Rectangle ScaledRectangle()
        {
            Rectangle rect = ToRectangle();
            rect.Width = (int)(bounds.Width * spriteScale);
            rect.Height = (int)(bounds.Height * spriteScale);
            rect.X += (int)((1f - spriteScale) * bounds.Width / 2f);
            rect.Y += (int)((1f - spriteScale) * bounds.Height / 2f);
            return rect;
        }
    }
}
