namespace Welvidex.Updater.Gui.Helpers;

/// <summary>
/// A row that knows which other row stands for the same item (its key), apart from its shown data.
/// </summary>
internal interface ISmartUpdateKey<in T>
{
    bool HasSameKeyAs(T other);
}
