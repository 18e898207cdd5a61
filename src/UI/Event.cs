/*
 * Event contracts for UI elements: clickable ones raise click, hold and release events, selectable
 * ones raise select and deselect, each passing the element.
 */
namespace Fish.UI;

internal delegate void ClickDelegate(UIElement element);
internal interface IClickable {
    public event ClickDelegate OnClick;
    public event ClickDelegate OnHold;
    public event ClickDelegate OnRelease;
}

public delegate void SelectDelegate(UIElement element);
internal interface ISelectable {
    public event SelectDelegate OnSelect;
    public event SelectDelegate OnDeselect;
}
