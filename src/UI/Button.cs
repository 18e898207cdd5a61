/*
 * Adds mouse click events and an optional toggled fill color to a UI element. While the element is
 * interactible and visible, Update calls UpdateClickEvents, which turns mouse press, hold and
 * release into OnClick, OnHold and OnRelease and records whether the press began over the button.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Fish.UI
{
    internal class Button : UIElement, IClickable
    {
        public event ClickDelegate? OnClick;

        public event ClickDelegate? OnHold;

        public event ClickDelegate? OnRelease;

        private bool held = false;

        public bool Held { get { return held; } }

        public Color toggledColor = Color.LightGreen;
        public bool toggleButton = false;
        bool toggled = false;
        public bool Toggled { get { return toggled; } set { toggled = value; } }

        public override void Draw()
        {
            // The fill color is swapped only around base.Draw and then restored, so fillColor
            // keeps its normal value outside drawing.
            if (toggled && toggleButton)
            {
                Color oldColor = fillColor;
                fillColor = toggledColor;
                base.Draw();
                fillColor = oldColor;
            }
            else base.Draw();
        }

        public override void Update()
        {
            if (interactible && visible)
                UpdateClickEvents(this);
        }
        /// <summary>
        /// Only one branch runs per call, tested in the order press, hold, release, so a frame with
        /// a new press never fires OnHold.
        /// </summary>
        public void UpdateClickEvents(UIElement sender)
        {
            if (MyFuncs.MousePress(1))
            {
                if (Contains(MyFuncs.MousePosition()))
                {
                    held = true;
                    Selected = true;
                    OnClick?.Invoke(sender);
                }
                else
                {
                    Selected = false;
                }
            }
            else if (MyFuncs.MouseHold(1) && Contains(MyFuncs.MousePosition()))
            {
                if (held)
                    OnHold?.Invoke(sender);
            }
            else if (MyFuncs.MouseRelease(1))
            {
                // Fires only if the press began on this button and the cursor is still over it,
                // while held is reset in every case.
                if (held && OnRelease != null && Contains(MyFuncs.MousePosition()))
                {
                    OnRelease.Invoke(sender);
                }
                held = false;
            }
        }
    }
}
