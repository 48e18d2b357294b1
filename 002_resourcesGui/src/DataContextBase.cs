using System.ComponentModel;

namespace resourcesGui
{
    /// <summary>
    /// Base of the view models: raises PropertyChanged for the names given. It uses no WPF type.
    /// </summary>
    public class DataContextBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void FirePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// One notification per name, in the order given; no names raises nothing.
        /// </summary>
        protected void FirePropertiesChanged(params string[] propertyNames)
        {
            foreach (var propertyName in propertyNames)
            {
                FirePropertyChanged(propertyName);
            }
        }
    }
}
