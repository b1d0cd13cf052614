/*
 * Chooses whether tab items load lazily or eagerly; two options.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public enum LoadTabItemsBehavior
    {
        LazyLoading,
        EagerLoading
    }
}
