/*
 * Defines three icon sizes and six job statuses, from Success to Busy.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public enum JobIconSize
    {
        Small,
        Medium,
        Large
    }

    public enum JobIconStatus
    {
        Success,
        Warning,
        Error,
        Pending,
        Queued,
        Busy
    }
}
