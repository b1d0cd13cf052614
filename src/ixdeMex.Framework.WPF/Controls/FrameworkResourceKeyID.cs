/*
 * Identifies framework resource keys; its only member is StepItemHorizontal.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    internal enum FrameworkResourceKeyID
    {
        StepItemHorizontal
    }
}
