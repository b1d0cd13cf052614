/*
 * Exposes a set of colour swatch brushes, held as static members of the outer Brushes class,
 * through instance properties of the nested SwatchProxy class, so code holding a SwatchProxy
 * object can read them. Each getter reads the static member again on every access and keeps no
 * copy, so a change to the underlying static value shows up at once. SwatchProxy holds no state of
 * its own. The import is needed for the Brush type. Inside the class, the name Brushes binds to
 * the enclosing Brushes type rather than System.Windows.Media.Brushes, because C# finds the
 * enclosing type before it looks in imported namespaces.
 */
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Styles
{
    public sealed partial class Brushes
    {
        internal sealed partial class SwatchProxy
        {
            /// <summary>
            /// The indigo vivid group here covers only steps 400 down to 000. Every property has
            /// the same one-line forwarding shape, so a swatch added to Brushes needs a matching
            /// line here before it can be read through the proxy.
            /// </summary>
            internal Brush SwatchIndigoVivid400 { get { return Brushes.SwatchIndigoVivid400; } }
            internal Brush SwatchIndigoVivid300 { get { return Brushes.SwatchIndigoVivid300; } }
            internal Brush SwatchIndigoVivid200 { get { return Brushes.SwatchIndigoVivid200; } }
            internal Brush SwatchIndigoVivid100 { get { return Brushes.SwatchIndigoVivid100; } }
            internal Brush SwatchIndigoVivid000 { get { return Brushes.SwatchIndigoVivid000; } }
            /// <summary>
            /// Purple runs the full ten steps from 900 down to 000. Each later group uses the same
            /// descending order, so neighbouring lines line up with the static members they forward
            /// to.
            /// </summary>
            internal Brush SwatchPurple900 { get { return Brushes.SwatchPurple900; } }
            internal Brush SwatchPurple800 { get { return Brushes.SwatchPurple800; } }
            internal Brush SwatchPurple700 { get { return Brushes.SwatchPurple700; } }
            internal Brush SwatchPurple600 { get { return Brushes.SwatchPurple600; } }
            internal Brush SwatchPurple500 { get { return Brushes.SwatchPurple500; } }
            internal Brush SwatchPurple400 { get { return Brushes.SwatchPurple400; } }
            internal Brush SwatchPurple300 { get { return Brushes.SwatchPurple300; } }
            internal Brush SwatchPurple200 { get { return Brushes.SwatchPurple200; } }
            internal Brush SwatchPurple100 { get { return Brushes.SwatchPurple100; } }
            internal Brush SwatchPurple000 { get { return Brushes.SwatchPurple000; } }
            /// <summary>
            /// A hue's Vivid group comes right after its plain group and has its own ten static
            /// brushes. The proxy does not derive one from the other; it forwards each one by name.
            /// </summary>
            internal Brush SwatchPurpleVivid900 { get { return Brushes.SwatchPurpleVivid900; } }
            internal Brush SwatchPurpleVivid800 { get { return Brushes.SwatchPurpleVivid800; } }
            internal Brush SwatchPurpleVivid700 { get { return Brushes.SwatchPurpleVivid700; } }
            internal Brush SwatchPurpleVivid600 { get { return Brushes.SwatchPurpleVivid600; } }
            internal Brush SwatchPurpleVivid500 { get { return Brushes.SwatchPurpleVivid500; } }
            internal Brush SwatchPurpleVivid400 { get { return Brushes.SwatchPurpleVivid400; } }
            internal Brush SwatchPurpleVivid300 { get { return Brushes.SwatchPurpleVivid300; } }
            internal Brush SwatchPurpleVivid200 { get { return Brushes.SwatchPurpleVivid200; } }
            internal Brush SwatchPurpleVivid100 { get { return Brushes.SwatchPurpleVivid100; } }
            internal Brush SwatchPurpleVivid000 { get { return Brushes.SwatchPurpleVivid000; } }
            /// <summary>
            /// Each getter must name the static member that matches its own property name. A slip
            /// such as returning SwatchMagenta800 from the 700 property would still compile and
            /// would quietly show the wrong colour.
            /// </summary>
            internal Brush SwatchMagenta900 { get { return Brushes.SwatchMagenta900; } }
            internal Brush SwatchMagenta800 { get { return Brushes.SwatchMagenta800; } }
            internal Brush SwatchMagenta700 { get { return Brushes.SwatchMagenta700; } }
            internal Brush SwatchMagenta600 { get { return Brushes.SwatchMagenta600; } }
            internal Brush SwatchMagenta500 { get { return Brushes.SwatchMagenta500; } }
            internal Brush SwatchMagenta400 { get { return Brushes.SwatchMagenta400; } }
            internal Brush SwatchMagenta300 { get { return Brushes.SwatchMagenta300; } }
            internal Brush SwatchMagenta200 { get { return Brushes.SwatchMagenta200; } }
            internal Brush SwatchMagenta100 { get { return Brushes.SwatchMagenta100; } }
            internal Brush SwatchMagenta000 { get { return Brushes.SwatchMagenta000; } }
            internal Brush SwatchMagentaVivid900 { get { return Brushes.SwatchMagentaVivid900; } }
            internal Brush SwatchMagentaVivid800 { get { return Brushes.SwatchMagentaVivid800; } }
            internal Brush SwatchMagentaVivid700 { get { return Brushes.SwatchMagentaVivid700; } }
            internal Brush SwatchMagentaVivid600 { get { return Brushes.SwatchMagentaVivid600; } }
            internal Brush SwatchMagentaVivid500 { get { return Brushes.SwatchMagentaVivid500; } }
            internal Brush SwatchMagentaVivid400 { get { return Brushes.SwatchMagentaVivid400; } }
            internal Brush SwatchMagentaVivid300 { get { return Brushes.SwatchMagentaVivid300; } }
            internal Brush SwatchMagentaVivid200 { get { return Brushes.SwatchMagentaVivid200; } }
            internal Brush SwatchMagentaVivid100 { get { return Brushes.SwatchMagentaVivid100; } }
            internal Brush SwatchMagentaVivid000 { get { return Brushes.SwatchMagentaVivid000; } }
            /// <summary>
            /// The properties have no setters, so a caller cannot replace a brush through the
            /// proxy. Any replacement has to be made on the static members of Brushes.
            /// </summary>
            internal Brush SwatchPink900 { get { return Brushes.SwatchPink900; } }
            internal Brush SwatchPink800 { get { return Brushes.SwatchPink800; } }
            internal Brush SwatchPink700 { get { return Brushes.SwatchPink700; } }
            internal Brush SwatchPink600 { get { return Brushes.SwatchPink600; } }
            internal Brush SwatchPink500 { get { return Brushes.SwatchPink500; } }
            internal Brush SwatchPink400 { get { return Brushes.SwatchPink400; } }
            internal Brush SwatchPink300 { get { return Brushes.SwatchPink300; } }
            internal Brush SwatchPink200 { get { return Brushes.SwatchPink200; } }
            internal Brush SwatchPink100 { get { return Brushes.SwatchPink100; } }
            internal Brush SwatchPink000 { get { return Brushes.SwatchPink000; } }
            internal Brush SwatchPinkVivid900 { get { return Brushes.SwatchPinkVivid900; } }
            internal Brush SwatchPinkVivid800 { get { return Brushes.SwatchPinkVivid800; } }
            internal Brush SwatchPinkVivid700 { get { return Brushes.SwatchPinkVivid700; } }
            internal Brush SwatchPinkVivid600 { get { return Brushes.SwatchPinkVivid600; } }
            internal Brush SwatchPinkVivid500 { get { return Brushes.SwatchPinkVivid500; } }
            internal Brush SwatchPinkVivid400 { get { return Brushes.SwatchPinkVivid400; } }
            internal Brush SwatchPinkVivid300 { get { return Brushes.SwatchPinkVivid300; } }
            internal Brush SwatchPinkVivid200 { get { return Brushes.SwatchPinkVivid200; } }
            internal Brush SwatchPinkVivid100 { get { return Brushes.SwatchPinkVivid100; } }
            internal Brush SwatchPinkVivid000 { get { return Brushes.SwatchPinkVivid000; } }
            /// <summary>
            /// The four grey families (BlueGrey, CoolGrey, Grey and WarmGrey) have no Vivid group
            /// and take ten steps each. That gives 105 forwarding properties in all: five indigo
            /// vivid plus ten groups of ten.
            /// </summary>
            internal Brush SwatchBlueGrey900 { get { return Brushes.SwatchBlueGrey900; } }
            internal Brush SwatchBlueGrey800 { get { return Brushes.SwatchBlueGrey800; } }
            internal Brush SwatchBlueGrey700 { get { return Brushes.SwatchBlueGrey700; } }
            internal Brush SwatchBlueGrey600 { get { return Brushes.SwatchBlueGrey600; } }
            internal Brush SwatchBlueGrey500 { get { return Brushes.SwatchBlueGrey500; } }
            internal Brush SwatchBlueGrey400 { get { return Brushes.SwatchBlueGrey400; } }
            internal Brush SwatchBlueGrey300 { get { return Brushes.SwatchBlueGrey300; } }
            internal Brush SwatchBlueGrey200 { get { return Brushes.SwatchBlueGrey200; } }
            internal Brush SwatchBlueGrey100 { get { return Brushes.SwatchBlueGrey100; } }
            internal Brush SwatchBlueGrey000 { get { return Brushes.SwatchBlueGrey000; } }
            /// <summary>
            /// The getter hands back the shared static instance itself. If that brush is not
            /// frozen, a caller that modifies it changes the colour for every user of the swatch.
            /// </summary>
            internal Brush SwatchCoolGrey900 { get { return Brushes.SwatchCoolGrey900; } }
            internal Brush SwatchCoolGrey800 { get { return Brushes.SwatchCoolGrey800; } }
            internal Brush SwatchCoolGrey700 { get { return Brushes.SwatchCoolGrey700; } }
            internal Brush SwatchCoolGrey600 { get { return Brushes.SwatchCoolGrey600; } }
            internal Brush SwatchCoolGrey500 { get { return Brushes.SwatchCoolGrey500; } }
            internal Brush SwatchCoolGrey400 { get { return Brushes.SwatchCoolGrey400; } }
            internal Brush SwatchCoolGrey300 { get { return Brushes.SwatchCoolGrey300; } }
            internal Brush SwatchCoolGrey200 { get { return Brushes.SwatchCoolGrey200; } }
            internal Brush SwatchCoolGrey100 { get { return Brushes.SwatchCoolGrey100; } }
            internal Brush SwatchCoolGrey000 { get { return Brushes.SwatchCoolGrey000; } }
            internal Brush SwatchGrey900 { get { return Brushes.SwatchGrey900; } }
            internal Brush SwatchGrey800 { get { return Brushes.SwatchGrey800; } }
            internal Brush SwatchGrey700 { get { return Brushes.SwatchGrey700; } }
            internal Brush SwatchGrey600 { get { return Brushes.SwatchGrey600; } }
            internal Brush SwatchGrey500 { get { return Brushes.SwatchGrey500; } }
            internal Brush SwatchGrey400 { get { return Brushes.SwatchGrey400; } }
            internal Brush SwatchGrey300 { get { return Brushes.SwatchGrey300; } }
            internal Brush SwatchGrey200 { get { return Brushes.SwatchGrey200; } }
            internal Brush SwatchGrey100 { get { return Brushes.SwatchGrey100; } }
            internal Brush SwatchGrey000 { get { return Brushes.SwatchGrey000; } }
            /// <summary>
            /// WarmGrey is the last family and follows the same 900-to-000 order, ending at
            /// SwatchWarmGrey000.
            /// </summary>
            internal Brush SwatchWarmGrey900 { get { return Brushes.SwatchWarmGrey900; } }
            internal Brush SwatchWarmGrey800 { get { return Brushes.SwatchWarmGrey800; } }
            internal Brush SwatchWarmGrey700 { get { return Brushes.SwatchWarmGrey700; } }
            internal Brush SwatchWarmGrey600 { get { return Brushes.SwatchWarmGrey600; } }
            internal Brush SwatchWarmGrey500 { get { return Brushes.SwatchWarmGrey500; } }
            internal Brush SwatchWarmGrey400 { get { return Brushes.SwatchWarmGrey400; } }
            internal Brush SwatchWarmGrey300 { get { return Brushes.SwatchWarmGrey300; } }
            internal Brush SwatchWarmGrey200 { get { return Brushes.SwatchWarmGrey200; } }
            internal Brush SwatchWarmGrey100 { get { return Brushes.SwatchWarmGrey100; } }
            internal Brush SwatchWarmGrey000 { get { return Brushes.SwatchWarmGrey000; } }
        }
    }
}
