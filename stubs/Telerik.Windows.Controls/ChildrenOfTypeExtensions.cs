// Stand-in for Telerik UI for WPF: ChildrenOfType<T> and FindChildByType<T>, the elements of a type below an element (all, or the first), from its visual and logical trees.
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public static class ChildrenOfTypeExtensions
    {
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            return Descendants(element, new HashSet<DependencyObject>()).OfType<T>();
        }

        public static T FindChildByType<T>(this DependencyObject element) where T : DependencyObject
        {
            return element.ChildrenOfType<T>().FirstOrDefault();
        }

        private static IEnumerable<DependencyObject> Descendants(DependencyObject element, HashSet<DependencyObject> seen)
        {
            var children = new List<DependencyObject>();
            if (element is Visual || element is System.Windows.Media.Media3D.Visual3D)
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
                    children.Add(VisualTreeHelper.GetChild(element, i));
            children.AddRange(LogicalTreeHelper.GetChildren(element).OfType<DependencyObject>());
            foreach (DependencyObject child in children)
            {
                if (!seen.Add(child))
                    continue;
                yield return child;
                foreach (DependencyObject inner in Descendants(child, seen))
                    yield return inner;
            }
        }
    }
}
