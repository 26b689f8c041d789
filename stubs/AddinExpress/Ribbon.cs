// Stands in for Add-in Express (AddinExpress.MSO) ribbon controls: tab, group, menu, split button, button,
// check box, separator, their Controls collections, OnClick/OnCreate events and the menu's create event args.
// The controls hold what the designer sets; ADXHost clicks them and opens menus as Excel's ribbon would.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;

namespace AddinExpress.MSO
{
    public enum ADXRibbons { msrExcelWorkbook }

    public enum ADXRibbonXControlSize { Large }

    // The control a ribbon callback is about; handlers get the clicked control itself.
    public interface IRibbonControl { }

    public delegate void ADXRibbonOnAction_EventHandler(object sender, IRibbonControl control, bool pressed);

    public delegate void ADXRibbonCreateMenu_EventHandler(object sender, ADXRibbonCreateMenuEventArgs e);

    public abstract class ADXRibbonControl : Component, IRibbonControl
    {
        /// <summary>
        /// Ribbon state here is only these flags, which ADXHost reads when a control is clicked or
        /// a menu is opened. Setting them redraws nothing, unlike Add-in Express, which has Office
        /// refresh the control on the ribbon.
        /// </summary>
        internal bool visible = true, enabled = true, pressed;
        internal ADXRibbonControl Parent;

        protected ADXRibbonControl(IContainer container) { container?.Add(this); }

        public string Id { get; set; }
        public ADXRibbons Ribbons { get; set; }
    }

    public class ADXRibbonControlCollection : Collection<ADXRibbonControl>
    {
        readonly ADXRibbonControl owner;
        internal ADXRibbonControlCollection(ADXRibbonControl owner) { this.owner = owner; }

        protected override void InsertItem(int index, ADXRibbonControl item)
        {
            item.Parent = owner;
            base.InsertItem(index, item);
        }
    }

    public class ADXRibbonTab : ADXRibbonControl
    {
        public ADXRibbonTab(IContainer container) : base(container) { Controls = new ADXRibbonControlCollection(this); }
        public string Caption { get; set; }
        public ADXRibbonControlCollection Controls { get; }
    }

    public class ADXRibbonGroup : ADXRibbonControl
    {
        public ADXRibbonGroup(IContainer container) : base(container) { Controls = new ADXRibbonControlCollection(this); }
        public string Caption { get; set; }
        public ADXRibbonControlCollection Controls { get; }
        public string ImageMso { get; set; }
        public Color ImageTransparentColor { get; set; }
        public bool Visible { get => visible; set => visible = value; }
    }

    public class ADXRibbonMenu : ADXRibbonControl
    {
        public ADXRibbonMenu(IContainer container) : base(container) { Controls = new ADXRibbonControlCollection(this); }
        public string Caption { get; set; }
        public ADXRibbonControlCollection Controls { get; }
        public string ImageMso { get; set; }
        public Color ImageTransparentColor { get; set; }
        public ADXRibbonXControlSize Size { get; set; }

        public event ADXRibbonCreateMenu_EventHandler OnCreate;
        internal void RaiseOnCreate(ADXRibbonCreateMenuEventArgs e) { OnCreate?.Invoke(this, e); }
    }

    public class ADXRibbonSplitButton : ADXRibbonControl
    {
        public ADXRibbonSplitButton(IContainer container) : base(container) { Controls = new ADXRibbonControlCollection(this); }
        public string Caption { get; set; }
        public ADXRibbonControlCollection Controls { get; }
        public string ImageMso { get; set; }
        public Color ImageTransparentColor { get; set; }
        public ADXRibbonXControlSize Size { get; set; }
        public bool Visible { get => visible; set => visible = value; }
    }

    public class ADXRibbonButton : ADXRibbonControl
    {
        public ADXRibbonButton(IContainer container) : base(container) { }
        public string Caption { get; set; }
        public string ImageMso { get; set; }
        public Color ImageTransparentColor { get; set; }
        public string ScreenTip { get; set; }
        public ADXRibbonXControlSize Size { get; set; }
        public bool ToggleButton { get; set; }
        public bool Visible { get => visible; set => visible = value; }

        public event ADXRibbonOnAction_EventHandler OnClick;
        internal void RaiseOnClick() { OnClick?.Invoke(this, this, pressed); }
    }

    public class ADXRibbonCheckBox : ADXRibbonControl
    {
        public ADXRibbonCheckBox(IContainer container) : base(container) { }
        public string Caption { get; set; }
        public bool Enabled { get => enabled; set => enabled = value; }
        public bool Pressed { get => pressed; set => pressed = value; }
        public bool Visible { get => visible; set => visible = value; }

        public event ADXRibbonOnAction_EventHandler OnClick;
        internal void RaiseOnClick() { OnClick?.Invoke(this, this, pressed); }
    }

    public class ADXRibbonSeparator : ADXRibbonControl
    {
        public ADXRibbonSeparator(IContainer container) : base(container) { }
        public bool Visible { get => visible; set => visible = value; }
    }

    // What a dynamic menu's OnCreate handler fills.
    public class ADXRibbonCreateMenuEventArgs : System.EventArgs
    {
        internal readonly List<ADXRibbonButton> Added = new List<ADXRibbonButton>();
        internal ADXRibbonCreateMenuEventArgs() { }

        public void Clear() { Added.Clear(); }
        public void AddControl(ADXRibbonButton control) { Added.Add(control); }
    }
}
