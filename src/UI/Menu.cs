/*
 * Base for a UI element that owns a list of child elements. While visible it updates and draws
 * each child in list order, and it draws no fill, border or text of its own.
 */
using System.Collections.Generic;

namespace Fish.UI
{
    internal abstract class Menu : UIElement
    {
        public List<UIElement> elements;

        /// <summary>
        /// The list is created before CreateMenu runs so that it can fill it. SetEvents runs
        /// afterwards so it can reach the created children. Both hooks run before any derived
        /// constructor body.
        /// </summary>
        public Menu()
        {
            elements = new List<UIElement>();
            CreateMenu();
            SetEvents();
        }

        // Use this to define what the menu contains,
        // e.g. buttons
        protected abstract void CreateMenu();
        protected abstract void SetEvents();

        public override void Update()
        {
            if (visible)
            {
                for (int i = 0; i < elements.Count; i++)
                {
                    elements[i].Update();
                }
            }
        }

        public override void Draw()
        {
            if (visible)
            {
                for (int i = 0; i < elements.Count; i++)
                {
                    elements[i].Draw();
                }
            }
        }
    }
}
