/*
 * Text box, numeric by default, that takes characters from the game window's TextInput event while
 * it is selected. It clamps its text into MinValue..MaxValue when it is deselected, when Enter is
 * pressed or when a bound changes. Mouse presses select or deselect it and raise the OnClick,
 * OnHold and OnRelease events. GetValue parses the text back to a float.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using ShapeUtils;
using System;
using System.Linq;

namespace Fish.UI
{
    internal class TextField : UIElement, IClickable
    {
        public event ClickDelegate OnClick;
        public event ClickDelegate OnHold;
        public event ClickDelegate OnRelease;

        public bool Held { get { return held; } }
        private bool held;

        #region
        /// <summary>
        /// Changing either bound re-clamps the current text immediately.
        /// </summary>
        public float MaxValue { get { return maxValue; } set { maxValue = value; BoundNumber(); } }
        public float MinValue { get { return minValue; } set { minValue = value; BoundNumber(); } }
        private float maxValue = 100f;
        private float minValue = 1f;
        #endregion
        public bool allowDecimal = true;
        /// <summary>
        /// Number of places BoundNumber keeps when allowDecimal is true; -1 skips truncation and
        /// only clamps.
        /// </summary>
        public int decimalPlaces = 2; //two decimal places, -1 for infinte

        public TextField()
        {
            // The handler fires for every character typed in the window, which is why TextInput
            // checks Selected and interactible itself.
            Game1.gameWindow.TextInput += TextInput;

            textType = TextType.numeric;
            textAlignHorizontal = HorizontalTextAlign.center;
            textAlignVertical = VerticalTextAlign.center;

            // The text starts empty, so this sets it to MinValue, "1" by default.
            if (textType == TextType.numeric) BoundNumber();
        }

        public override void Draw()
        {
            if (visible)
            {
                // A selected field is filled gray instead of with fillColor.
                if (drawFill && Selected)
                {
                    ShapeBatch.Box(TopLeft.X, TopLeft.Y, Scale.X, Scale.Y, Color.Gray);
                }
                else if (drawFill)
                {
                    ShapeBatch.Box(TopLeft.X, TopLeft.Y, Scale.X, Scale.Y, fillColor);
                }

                if (drawBorder)
                {
                    ShapeBatch.BoxOutline(TopLeft.X, TopLeft.Y, Scale.X, Scale.Y, borderWidth, borderColor);
                }

                DrawText();
            }
        }

        public override void Update()
        {
            if (interactible && visible) UpdateClickEvents(this);
        }
        //click down on the text field
        public void UpdateClickEvents(UIElement sender)
        {
            //click
            if (MyFuncs.MousePress(1))
            {
                // Pressing inside the field selects it and marks it held. Pressing anywhere else
                // deselects a selected field after clamping its number.
                if (this.Contains(MyFuncs.MousePosition()))
                {
                    held = true;
                    Selected = true;
                    OnClick?.Invoke(sender);
                }
                else if (Selected)
                {
                    if (this.textType == TextType.numeric) BoundNumber();
                    Selected = false;
                }
            }

            //hold
            else if (MyFuncs.MouseHold(1) && this.Contains(MyFuncs.MousePosition()))
            {
                if      (held && OnHold != null)
                {
                    OnHold(sender);
                }
            }

            //release
            else if (MyFuncs.MouseRelease(1))
            {
                // OnRelease needs the press to have started on this field and the release to land
                // inside it. held is cleared on any release.
                if (held && OnRelease != null && this.Contains(MyFuncs.MousePosition()))
                {
                    OnRelease(sender);
                }
                held = false;
            }
        }

        public void TextInput(object sender, TextInputEventArgs e)
        {
            if (Selected && interactible)
            {
                // For numeric and alphanumeric fields, digits always pass. A '.' passes only when
                // decimals are allowed and none is present yet, so at most one appears.
                if      ((textType == TextType.numeric || textType == TextType.alphanumeric) && 
                        (char.IsDigit(e.Character) || (allowDecimal && e.Character == '.' && !text.Contains('.'))))
                {
                        text += e.Character;
                }
                else if ((textType == TextType.alphabetical || textType == TextType.alphanumeric) && char.IsLetter(e.Character))
                {
                        text += e.Character;
                }
                else if (e.Key == Keys.Enter)
                {
                    if (this.textType == TextType.numeric) BoundNumber();
                    Selected = false;
                }
                else if (e.Key == Keys.Back && text.Length > 0)
                {
                    // Removes the last character; on empty text nothing happens.
                    text = text[0..^1];
                }
            }
        }

        public float GetValue()
        {
            if (textType != TextType.numeric)
            {
                throw new Exception("Text field is not numeric.");
            }

            float f;
            // Empty text reads as 0, and any other unparsable text throws.
            if (float.TryParse(text, out f))
            {
                return f;
            }
            else if (text == "")
            {
                return 0; //default
            }
            else
            {
                throw new Exception("A number could not be parsed from text field.");
            }
        }

        private void BoundNumber()
        {
            // Empty text, null or a lone '.' resets to MinValue instead of failing to parse.
            if (text == "" || text == null || text == ".")
            {
                text = minValue.ToString();
            }
            else if (float.TryParse(text, out float output))
            {   //bound either by truncation or rounding depending on the precision
                // Example: "150.789" with two places and a maximum of 100 is truncated to two
                // places, then clamped to 100. With allowDecimal false, "3.7" clamps to 3.7 and
                // the int cast turns it into "3".
                if (allowDecimal)
                {
                    //infinite decimal precision, only round big numbers
                    if (decimalPlaces == -1) text = MathHelper.Clamp(output, minValue, maxValue).ToString();
                    else                     text = MathHelper.Clamp(MyFuncs.Truncate(output, decimalPlaces), minValue, maxValue).ToString();
                }
                else
                {
                    text = ((int)MathHelper.Clamp(output, minValue, maxValue)).ToString();
                }
            }
            else
            {
                // Text assigned through the Text property is not filtered, so non-numeric content
                // can reach this point.
                throw new Exception("A number could not be parsed from text field.");
            }
        }
    }
}
