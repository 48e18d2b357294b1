using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// Base class for view models implementing INotifyPropertyChanged.
/// </summary>
internal abstract class ViewModelBase : INotifyPropertyChanged
{
    #region INotifyPropertyChanged Implementation

    public event PropertyChangedEventHandler? PropertyChanged;

    /// <summary>
    /// Raises the PropertyChanged event.
    /// </summary>
    /// <param name="propertyName">Name of the changed property.</param>
    protected void OnPropertyChanged([CallerMemberName] string? propertyName = null)
    {
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }

    /// <summary>
    /// Sets a property value and raises PropertyChanged if value changed.
    /// </summary>
    /// <typeparam name="T">Property type.</typeparam>
    /// <param name="field">Reference to backing field.</param>
    /// <param name="value">New value.</param>
    /// <param name="propertyName">Property name (auto-populated by compiler).</param>
    /// <returns>True if value changed, false otherwise.</returns>
    protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string? propertyName = null)
    {
        if (Equals(field, value))
        {
            return false;
        }

        field = value;
        OnPropertyChanged(propertyName);
        return true;
    }

    #endregion
}
