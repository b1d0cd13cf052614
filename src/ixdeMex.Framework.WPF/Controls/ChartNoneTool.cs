/*
 * A chart tool that adds nothing beyond the ChartToolBase defaults.
 */
using ixdeMex.Framework.WPF.Annotation;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ChartNoneTool : ChartToolBase
    {
        public ChartNoneTool() : base()
        {

        }
    }
}
