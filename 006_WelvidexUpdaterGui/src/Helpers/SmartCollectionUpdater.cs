using System.Collections.ObjectModel;

namespace Welvidex.Updater.Gui.Helpers;

/// <summary>
/// Brings a bound collection in line with new rows while touching only what changed, so the view keeps
/// its selection and scroll position across refreshes.
/// </summary>
internal static class SmartCollectionUpdater
{
    public static void SmartUpdate<T>(ObservableCollection<T> target, IEnumerable<T> source)
        where T : class, ISmartUpdateKey<T>, IEquatable<T>
    {
        var items = source.ToList();
        for (int i = target.Count - 1; i >= 0; i--)
        {
            if (!items.Any(item => item.HasSameKeyAs(target[i])))
            {
                target.RemoveAt(i);
            }
        }

        for (int i = 0; i < items.Count; i++)
        {
            var existing = target.Select((row, index) => (row, index)).FirstOrDefault(x => x.row.HasSameKeyAs(items[i]));
            if (existing.row is null)
            {
                target.Insert(i, items[i]);
            }
            else
            {
                if (existing.index != i)
                {
                    target.Move(existing.index, i);
                }

                if (!target[i].Equals(items[i]))
                {
                    target[i] = items[i];
                }
            }
        }
    }
}
