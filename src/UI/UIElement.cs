/*
 * Base class for screen UI. It keeps an unanchored Bounds at Position plus a cached topLeft that
 * applies the horizontal and vertical anchors against the screen size. Fill, border and aligned
 * text are all drawn from that top-left corner, and the text is queued as a QueueText through
 * Game1.AddQueueText. Selected raises OnSelect and OnDeselect when its value changes, and Contains
 * maps screen points back into the bounds' own space.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using ShapeUtils;
using System;
using System.Linq;

namespace Fish.UI
{
    public abstract class UIElement : ISelectable
    {
        public enum     AnchorHorizontal     { left, middle, right }
        public enum     AnchorVertical       {top, middle, bottom}
        public enum     HorizontalTextAlign  {left, center, right}
        public enum     VerticalTextAlign    {top, center, bottom}
        public enum     TextType             {alphanumeric, numeric, alphabetical}

        public event SelectDelegate OnSelect;
        public event SelectDelegate OnDeselect;

        protected Bounds bounds;
        private bool selected = false;    
        public SpriteFont font;

        /// <summary>
        /// Events fire only on a real change and before the field updates, so handlers still read
        /// the old Selected value. Setting the same value fires nothing.
        /// </summary>
        public bool Selected { get { return selected; } 
                               set { if      (!selected && value  &&  OnSelect  != null)   OnSelect(this);
                                     else if (selected && !value &&  OnDeselect != null)   OnDeselect(this); 
                                     selected = value; } }
        public string Text { get { return text; } set { text = value; } }
        /// <summary>
        /// Setting Position or Scale recomputes topLeft. Changing anchorHorizontal or
        /// anchorVertical alone does not, so set the anchors before Position or Scale.
        /// </summary>
        public Vector2 Position { get { return bounds.Position; } set { bounds.Position = value; topLeft = GetTopLeft(); } }
        public Vector2 Scale { get { return bounds.Scale; } set { bounds.Scale = value; topLeft = GetTopLeft(); } }
        public Vector2 TopLeft { get { return topLeft; } }
        public float Top { get { return topLeft.Y;  } }
        public float Bottom { get { return topLeft.Y + Scale.Y; } }
        public float Left { get { return topLeft.X;  } }
        public float Right { get { return topLeft.X + Scale.X; } }

        public TextType textType = TextType.alphanumeric;
        public HorizontalTextAlign textAlignHorizontal = HorizontalTextAlign.left;
        public VerticalTextAlign textAlignVertical = VerticalTextAlign.top;

        private Vector2 topLeft;
        public AnchorHorizontal anchorHorizontal = AnchorHorizontal.left;
        public AnchorVertical anchorVertical = AnchorVertical.top;

        public bool visible = true;
        public bool interactible = true;

        public bool drawBorder = true;
        public bool drawFill = true;
        public Color fillColor = Color.White;
        public Color borderColor = Color.Black;
        public Color textColor = Color.Black;
        public float borderWidth = 3;

        protected string text = "";

        public UIElement()
        {
            bounds = new Bounds();
            // bounds must exist before this setter runs, because it writes bounds.Scale and
            // recomputes topLeft. The default size is 10 by 10.
            Scale = new Vector2(10,10);
            topLeft = GetTopLeft();
            font = Game1.largeFont;
        }

        public Bounds Bounds { get { return bounds; } }

        public virtual void Update() { }
        public virtual void Draw()
        {
            if (visible)
            {
                Vector2 TL = TopLeft;

                //fill
                if (drawFill)
                {
                    ShapeBatch.Box(TL.X, TL.Y, Scale.X, Scale.Y, fillColor);
                }

                //border
                if (drawBorder)
                {
                    ShapeBatch.BoxOutline(TL.X, TL.Y, Scale.X, Scale.Y, borderWidth, borderColor);
                }

                //text
                DrawText();
            }
        }

        private Vector2 GetTopLeft()
        {
            Vector2 value = Position;

            // Anchors add offsets to Position. With middle, a screen width of 800 and Scale.X 100,
            // X grows by 400 - 50 = 350. With right it grows by 700, so Position acts as an offset
            // from that edge.
            if      (anchorHorizontal == AnchorHorizontal.middle) value.X += (Game1.ScreenWidth / 2) - (Scale.X / 2);
            else if (anchorHorizontal == AnchorHorizontal.right ) value.X += Game1.ScreenWidth - Scale.X;

            if      (anchorVertical == AnchorVertical.middle)     value.Y += (Game1.ScreenHeight / 2) - (Scale.Y / 2);
            else if (anchorVertical == AnchorVertical.bottom)     value.Y += Game1.ScreenHeight - Scale.Y;

            return value;
        }

        //Draw text based on current settings
        protected void DrawText()
        {
            if (text != null)
            {
                // Example for centered text: TopLeft.X 100, Scale.X 200 and a text width of 50
                // give X = 100 + 100 - 25 = 175. Right alignment would give 250.
                Vector2 textDims = font.MeasureString(text);
                Vector2 pos = Vector2.Zero;
                float value;

                switch (textAlignHorizontal)
                {
                    case HorizontalTextAlign.left:
                        value = TopLeft.X;
                        break;
                    case HorizontalTextAlign.center:
                        value = TopLeft.X + (Scale.X / 2) - (textDims.X / 2);
                        break;
                    case HorizontalTextAlign.right:
                        value = TopLeft.X + Scale.X - textDims.X;
                        break;
                    default:
                        value = TopLeft.X;
                        break;
                }
                pos.X = value;

                switch (textAlignVertical)
                {
                    case VerticalTextAlign.top:
                        value = TopLeft.Y;
                        break;
                    case VerticalTextAlign.center:
                        value = TopLeft.Y + (Scale.Y / 2) - (textDims.Y / 2);
                        break;
                    case VerticalTextAlign.bottom:
                        value = TopLeft.Y + Scale.Y - textDims.Y;
                        break;
                    default:
                        value = TopLeft.Y;
                        break;
                }
                pos.Y = value;

                // The text is queued rather than drawn here; null text skips this.
                Game1.AddQueueText(new QueueText(font, text, pos, textColor));
            }
        }

        public virtual bool Contains(Vector2 pos)
        {
            // Bounds sits at the unanchored Position while drawing uses TopLeft, so the point is
            // shifted by Position - TopLeft. A click at TopLeft is tested as a click at Position.
            return bounds.Contains(pos + Position - TopLeft);
        }

        public virtual Rectangle ToRectangle()
        {
            // Built from the anchored TopLeft and bounds.Scale, both converted with ToPoint.
            return new Rectangle(TopLeft.ToPoint(), bounds.Scale.ToPoint());
        }

    }
}
