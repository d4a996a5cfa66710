// Stand-in for Telerik helpers the GUI calls: ParentOfType/ChildrenOfType over the WPF trees, TypeHelpers.PropertyName,
// the application theme (StyleManager, Windows8Theme, Windows8Palette) and the LocalizationManager.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Expression = System.Linq.Expressions.Expression;
using System.Resources;
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public static class ParentOfTypeExtensions
    {
        /// <summary>The nearest ancestor of type T, through the visual tree or, where there is none, the logical tree.</summary>
        public static T ParentOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            DependencyObject parent = GetParent(element);
            while (parent != null && !(parent is T))
                parent = GetParent(parent);
            return (T)parent;
        }

        internal static DependencyObject GetParent(DependencyObject element)
        {
            DependencyObject parent = element is Visual ? VisualTreeHelper.GetParent(element) : null;
            return parent ?? LogicalTreeHelper.GetParent(element);
        }
    }

    public static class ChildrenOfTypeExtensions
    {
        /// <summary>All descendants of type T, through the visual tree and the logical tree.</summary>
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            var found = new List<T>();
            Collect(element, found, new HashSet<DependencyObject>());
            return found;
        }

        private static void Collect<T>(DependencyObject element, List<T> found, HashSet<DependencyObject> seen) where T : DependencyObject
        {
            var children = new List<DependencyObject>();
            if (element is Visual)
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
                    children.Add(VisualTreeHelper.GetChild(element, i));
            children.AddRange(LogicalTreeHelper.GetChildren(element).OfType<DependencyObject>());
            foreach (DependencyObject child in children)
            {
                if (!seen.Add(child))
                    continue;
                if (child is T)
                    found.Add((T)child);
                Collect(child, found, seen);
            }
        }
    }

    public static class TypeHelpers
    {
        /// <summary>The name of the property an expression such as p => p.Name reads.</summary>
        public static string PropertyName<T>(Expression<Func<T, object>> property)
        {
            Expression body = property.Body;
            if (body is UnaryExpression)
                body = ((UnaryExpression)body).Operand;
            return ((MemberExpression)body).Member.Name;
        }
    }

    public abstract class Theme
    {
    }

    public class Windows8Theme : Theme
    {
    }

    public static class StyleManager
    {
        /// <summary>The theme every control takes unless it sets its own.</summary>
        public static Theme ApplicationTheme { get; set; }
    }

    public class Windows8Palette
    {
        public static Windows8Palette Palette { get; } = new Windows8Palette();

        public Color AccentColor { get; set; }
    }

    /// <summary>Where the controls look up their own texts.</summary>
    public class LocalizationManager
    {
        public static LocalizationManager Manager { get; set; } = new LocalizationManager();

        public ResourceManager ResourceManager { get; set; }
    }
}
