// Stand-in for DevComponents.DotNetBar: reads the stand-in's own plain XML format of bar definitions.
using System;
using System.Globalization;
using System.Xml;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// Bar definition files (DotNetBarManager.DefinitionName) in this plain format:
    /// <code>
    /// &lt;bars&gt;
    ///   &lt;bar name="mainmenu" text="Main menu" dock="top" line="0" menubar="true"&gt;
    ///     &lt;item type="button" name="mnuFile" text="&amp;amp;File"&gt;
    ///       &lt;item type="button" name="mnuFileExit" text="E&amp;amp;xit" image="3" shortcut="CtrlX" begingroup="true"/&gt;
    ///     &lt;/item&gt;
    ///   &lt;/bar&gt;
    ///   &lt;bar name="statusbar" dock="bottom"&gt;
    ///     &lt;item type="label" name="sbInfo" text="Ready" width="300"/&gt;
    ///     &lt;item type="progressbar" name="pbMain" maximum="100"/&gt;
    ///   &lt;/bar&gt;
    ///   &lt;bar name="logBar" text="Log" dock="bottom" caption="true" canhide="true"&gt;
    ///     &lt;item type="dockcontainer" name="dwLog" text="Log" height="150"/&gt;
    ///   &lt;/bar&gt;
    ///   &lt;contextmenus&gt;
    ///     &lt;item type="button" name="cmDev"&gt;&lt;item type="button" name="cmDevRemove" text="Remove"/&gt;&lt;/item&gt;
    ///   &lt;/contextmenus&gt;
    /// &lt;/bars&gt;
    /// </code>
    /// bar: name, text, dock (none, top, bottom, left, right, document), line, menubar, visible,
    /// caption (a caption with the text), canhide, width, height. item: type (button, label,
    /// combobox, textbox, progressbar, dockcontainer), name, text, image (index in the manager's
    /// Images), enabled, visible, checked, begingroup, tooltip, shortcut (an eShortcut name),
    /// optiongroup, width, height, maximum, tag (the item's Tag text); a button's child items are its
    /// sub-items.
    /// </summary>
    internal static class BarDefinition
    {
        public static void Load(DotNetBarManager manager, string fileName)
        {
            XmlDocument document = new XmlDocument();
            document.XmlResolver = null;
            document.Load(fileName);
            XmlElement root = document.DocumentElement;
            foreach (XmlNode node in root.ChildNodes)
            {
                XmlElement element = node as XmlElement;
                if (element == null) continue;
                if (element.Name == "bar")
                {
                    manager.Bars.Add(ReadBar(element));
                }
                else if (element.Name == "contextmenus")
                {
                    foreach (XmlElement item in element.SelectNodes("item"))
                        manager.ContextMenus.Add(ReadItem(item));
                }
            }
        }

        private static Bar ReadBar(XmlElement element)
        {
            Bar bar = new Bar(Text(element, "text", ""));
            ((System.ComponentModel.ISupportInitialize)bar).BeginInit();
            bar.Name = Text(element, "name", "");
            bar.MenuBar = Flag(element, "menubar", false);
            bar.DockLine = Number(element, "line", 0);
            bar.CanHide = Flag(element, "canhide", false);
            if (Flag(element, "caption", false)) bar.GrabHandleStyle = eGrabHandleStyle.Caption;
            if (element.HasAttribute("width")) bar.Width = Number(element, "width", bar.Width);
            if (element.HasAttribute("height")) bar.Height = Number(element, "height", bar.Height);
            foreach (XmlElement item in element.SelectNodes("item"))
                bar.Items.Add(ReadItem(item));
            if (bar.IsDockContainer) bar.LayoutType = eLayoutType.DockContainer;
            bar.Visible = Flag(element, "visible", true);
            ((System.ComponentModel.ISupportInitialize)bar).EndInit();
            bar.DockSide = (eDockSide)Enum.Parse(typeof(eDockSide), Text(element, "dock", "top"), true);
            return bar;
        }

        private static BaseItem ReadItem(XmlElement element)
        {
            string type = Text(element, "type", "button").ToLowerInvariant();
            string name = Text(element, "name", "");
            string text = Text(element, "text", "");
            BaseItem item;
            switch (type)
            {
                case "button":
                    ButtonItem button = new ButtonItem(name, text);
                    button.ImageIndex = Number(element, "image", -1);
                    button.Checked = Flag(element, "checked", false);
                    button.OptionGroup = Text(element, "optiongroup", "");
                    if (element.HasAttribute("shortcut"))
                        button.Shortcuts.Add((eShortcut)Enum.Parse(typeof(eShortcut), element.GetAttribute("shortcut"), true));
                    foreach (XmlElement sub in element.SelectNodes("item"))
                        button.SubItems.Add(ReadItem(sub));
                    item = button;
                    break;
                case "label":
                    LabelItem label = new LabelItem(name, text);
                    label.ImageIndex = Number(element, "image", -1);
                    label.Width = Number(element, "width", 0);
                    label.Height = Number(element, "height", 0);
                    item = label;
                    break;
                case "combobox":
                    ComboBoxItem combo = new ComboBoxItem(name, text);
                    if (element.HasAttribute("width")) combo.ComboWidth = Number(element, "width", 0);
                    item = combo;
                    break;
                case "textbox":
                    TextBoxItem textBox = new TextBoxItem(name, text);
                    if (element.HasAttribute("width")) textBox.TextBoxWidth = Number(element, "width", 0);
                    item = textBox;
                    break;
                case "progressbar":
                    ProgressBarItem progress = new ProgressBarItem(name, text);
                    progress.Maximum = Number(element, "maximum", 100);
                    if (element.HasAttribute("width")) progress.Width = Number(element, "width", 0);
                    item = progress;
                    break;
                case "dockcontainer":
                    DockContainerItem page = new DockContainerItem(name, text);
                    page.Width = Number(element, "width", 0);
                    page.Height = Number(element, "height", 0);
                    item = page;
                    break;
                default:
                    throw new XmlException("Unknown bar item type '" + type + "' of item '" + name + "'.");
            }
            item.Enabled = Flag(element, "enabled", true);
            item.Visible = Flag(element, "visible", true);
            item.BeginGroup = Flag(element, "begingroup", false);
            item.Tooltip = Text(element, "tooltip", "");
            if (element.HasAttribute("tag")) item.Tag = element.GetAttribute("tag");
            return item;
        }

        private static string Text(XmlElement element, string attribute, string otherwise)
        {
            return element.HasAttribute(attribute) ? element.GetAttribute(attribute) : otherwise;
        }

        private static bool Flag(XmlElement element, string attribute, bool otherwise)
        {
            return element.HasAttribute(attribute) ? XmlConvert.ToBoolean(element.GetAttribute(attribute)) : otherwise;
        }

        private static int Number(XmlElement element, string attribute, int otherwise)
        {
            return element.HasAttribute(attribute) ? int.Parse(element.GetAttribute(attribute), CultureInfo.InvariantCulture) : otherwise;
        }
    }
}
