// Stand-in for Telerik UI for WPF: RadDocking with its split containers, pane groups and panes, and a layout that saves and loads each pane's hidden state.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Xml.Linq;
using Telerik.Windows.Controls.Docking;

namespace Telerik.Windows.Controls
{
    public class RadDocking : ItemsControl
    {
        public static readonly DependencyProperty SerializationTagProperty =
            DependencyProperty.RegisterAttached("SerializationTag", typeof(string), typeof(RadDocking), new PropertyMetadata(string.Empty));

        /// <summary>
        /// Only callers set it here; in Telerik the docking also changes it as panes are activated.
        /// </summary>
        public static readonly DependencyProperty ActivePaneProperty =
            DependencyProperty.Register("ActivePane", typeof(RadPane), typeof(RadDocking));

        public static string GetSerializationTag(DependencyObject obj)
        {
            return (string)obj.GetValue(SerializationTagProperty);
        }

        public static void SetSerializationTag(DependencyObject obj, string value)
        {
            obj.SetValue(SerializationTagProperty, value);
        }

        public RadPane ActivePane
        {
            get => (RadPane)GetValue(ActivePaneProperty);
            set => SetValue(ActivePaneProperty, value);
        }

        /// <summary>Every pane in the docking, through its split containers and pane groups.</summary>
        public IEnumerable<RadPane> Panes => PanesOf(Items);

        private static IEnumerable<RadPane> PanesOf(ItemCollection items)
        {
            foreach (object item in items)
            {
                if (item is RadPane pane)
                    yield return pane;
                else if (item is ItemsControl container)
                    foreach (RadPane inner in PanesOf(container.Items))
                        yield return inner;
            }
        }

        /// <summary>Writes each pane's serialization tag and hidden state as XML; the stream is left at its end.</summary>
        public void SaveLayout(Stream destination)
        {
            var layout = new XElement("RadDocking",
                Panes.Select(p => new XElement("RadPane",
                    new XAttribute("SerializationTag", GetSerializationTag(p)),
                    new XAttribute("IsHidden", p.IsHidden))));
            var writer = new StreamWriter(destination);
            layout.Save(writer);
            writer.Flush();
        }

        /// <summary>Sets the hidden state of each pane whose tag the layout names; other panes stay as they are.</summary>
        public void LoadLayout(Stream source)
        {
            XElement layout = XElement.Load(source);
            foreach (XElement element in layout.Descendants("RadPane"))
            {
                string tag = (string)element.Attribute("SerializationTag");
                RadPane pane = Panes.FirstOrDefault(p => GetSerializationTag(p) == tag);
                if (pane != null)
                    pane.IsHidden = (bool?)element.Attribute("IsHidden") ?? false;
            }
        }
    }

    public class RadSplitContainer : ItemsControl
    {
        public static readonly DependencyProperty InitialPositionProperty =
            DependencyProperty.Register("InitialPosition", typeof(DockState), typeof(RadSplitContainer));

        public DockState InitialPosition
        {
            get => (DockState)GetValue(InitialPositionProperty);
            set => SetValue(InitialPositionProperty, value);
        }
    }

    public class RadPaneGroup : ItemsControl
    {
    }

    public class RadPane : HeaderedContentControl
    {
        public static readonly DependencyProperty IsHiddenProperty =
            DependencyProperty.Register("IsHidden", typeof(bool), typeof(RadPane), new PropertyMetadata(false, OnIsHiddenChanged));

        public bool IsHidden
        {
            get => (bool)GetValue(IsHiddenProperty);
            set => SetValue(IsHiddenProperty, value);
        }

        private static void OnIsHiddenChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((RadPane)d).Visibility = (bool)e.NewValue ? Visibility.Collapsed : Visibility.Visible;
        }
    }
}

namespace Telerik.Windows.Controls.Docking
{
    /// <summary>
    /// Holds only DockedLeft here; Telerik's DockState also has the other three sides and the
    /// floating states.
    /// </summary>
    public enum DockState
    {
        DockedLeft
    }

    /// <summary>Makes the windows that hold floating panes.</summary>
    public class DefaultGeneratedItemsFactory
    {
        /// <summary>
        /// No code in this stub calls it, as no pane floats; Telerik's factory also makes pane
        /// groups and split containers.
        /// </summary>
        public virtual ToolWindow CreateToolWindow()
        {
            return new ToolWindow();
        }
    }

    public class ToolWindow : ContentControl
    {
    }
}
