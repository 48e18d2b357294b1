using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Welvidex.License.Wizard.Services
{
    public static class DependencyObjectExtensions
    {
        /// <summary>
        /// Every descendant of type T in the visual tree, depth first in visual order.
        /// </summary>
        public static IEnumerable<T> FindVisualChildren<T>(this DependencyObject parent) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                if (child is T typedChild)
                {
                    yield return typedChild;
                }
                foreach (var descendant in FindVisualChildren<T>(child))
                {
                    yield return descendant;
                }
            }
        }
    }
}
