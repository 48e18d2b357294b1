/*
 * WPF user control with one extra dependency property, TextForeground, a brush that defaults to
 * black and can be set or bound on each instance; the constructor only loads the layout defined in
 * XAML.
 */
using System.Windows.Controls;
using System.Windows;
using System.Windows.Media;

namespace resourcesGui.Controls
{
    public partial class FloatingServerControl : UserControl
    {
        public static readonly DependencyProperty TextForegroundProperty =
                DependencyProperty.Register("TextForeground", typeof(Brush), typeof(FloatingServerControl), new PropertyMetadata(Brushes.Black));

        public Brush TextForeground { get { return (Brush)GetValue(TextForegroundProperty); } set { SetValue(TextForegroundProperty, value); } }

        public FloatingServerControl()
        {
            InitializeComponent();
        }
    }
}
