/*
 * Exposes a palette of named WPF brushes as static properties, each created on first read from a
 * fixed hex colour string and then kept for reuse. Every getter checks its own backing field. When
 * the field is null, it calls CreateBrush with that property's string, stores the result and
 * returns it; otherwise it returns the stored brush unchanged. The setters write straight to the
 * same field, so callers can swap in their own brush. Because the fields are static, a swap is
 * seen by every later reader in the process. No call order is required, and any property may be
 * read or set first.
 */
namespace ixdeMex.Framework.WPF.Styles
{
    using System.Windows;
    using System.Windows.Media;

    /// <summary>
    /// Provides the system <see cref="Brush"/> instances
    /// </summary>
    public sealed partial class Brushes
    {
        /// <summary>
        /// On the first read _SwatchOrangeVivid800 is null, so the ?? evaluates its right side:
        /// CreateBrush("#AD1D07") runs, its result is stored in the field, and that stored value is
        /// returned. On the second read the field is non-null, so the same instance comes back with
        /// no further CreateBrush call.
        /// </summary>
        public static Brush SwatchOrangeVivid800 { get => _SwatchOrangeVivid800 ?? (_SwatchOrangeVivid800 = CreateBrush("#AD1D07")); set => _SwatchOrangeVivid800 = value; }
        /// <summary>
        /// The parenthesised assignment is itself an expression whose value is the brush just
        /// stored, which is how the getter caches and returns in one statement. Without the
        /// assignment, CreateBrush("#C52707") would run on every read instead of once.
        /// </summary>
        public static Brush SwatchOrangeVivid700 { get => _SwatchOrangeVivid700 ?? (_SwatchOrangeVivid700 = CreateBrush("#C52707")); set => _SwatchOrangeVivid700 = value; }
        public static Brush SwatchOrangeVivid600 { get => _SwatchOrangeVivid600 ?? (_SwatchOrangeVivid600 = CreateBrush("#DE3A11")); set => _SwatchOrangeVivid600 = value; }
        /// <summary>
        /// Setting a property to null is not rejected; it simply clears the field. The next read
        /// then finds null and calls CreateBrush("#F35627") again, caching that fresh result, so
        /// each entry's cache can be reset on its own.
        /// </summary>
        public static Brush SwatchOrangeVivid500 { get => _SwatchOrangeVivid500 ?? (_SwatchOrangeVivid500 = CreateBrush("#F35627")); set => _SwatchOrangeVivid500 = value; }
        public static Brush SwatchOrangeVivid400 { get => _SwatchOrangeVivid400 ?? (_SwatchOrangeVivid400 = CreateBrush("#F9703E")); set => _SwatchOrangeVivid400 = value; }
        public static Brush SwatchOrangeVivid300 { get => _SwatchOrangeVivid300 ?? (_SwatchOrangeVivid300 = CreateBrush("#FF9466")); set => _SwatchOrangeVivid300 = value; }
        public static Brush SwatchOrangeVivid200 { get => _SwatchOrangeVivid200 ?? (_SwatchOrangeVivid200 = CreateBrush("#FFB088")); set => _SwatchOrangeVivid200 = value; }
        public static Brush SwatchOrangeVivid100 { get => _SwatchOrangeVivid100 ?? (_SwatchOrangeVivid100 = CreateBrush("#FFD0B5")); set => _SwatchOrangeVivid100 = value; }
        /// <summary>
        /// Suffixes run from 900 down to 000 in steps of 100 within a group. Callers reach each
        /// entry by property name, and nothing here depends on declaration order, so reordering the
        /// lines changes no behaviour.
        /// </summary>
        public static Brush SwatchOrangeVivid000 { get => _SwatchOrangeVivid000 ?? (_SwatchOrangeVivid000 = CreateBrush("#FFE8D9")); set => _SwatchOrangeVivid000 = value; }
        /// <summary>
        /// Every step in a group has its own field. Assigning a custom brush to, say,
        /// SwatchYellow500 leaves the other Yellow steps on their lazily created defaults, so
        /// overriding part of a group mixes custom and default brushes.
        /// </summary>
        public static Brush SwatchYellow900 { get => _SwatchYellow900 ?? (_SwatchYellow900 = CreateBrush("#513C06")); set => _SwatchYellow900 = value; }
        public static Brush SwatchYellow800 { get => _SwatchYellow800 ?? (_SwatchYellow800 = CreateBrush("#7C5E10")); set => _SwatchYellow800 = value; }
        public static Brush SwatchYellow700 { get => _SwatchYellow700 ?? (_SwatchYellow700 = CreateBrush("#A27C1A")); set => _SwatchYellow700 = value; }
        public static Brush SwatchYellow600 { get => _SwatchYellow600 ?? (_SwatchYellow600 = CreateBrush("#C99A2E")); set => _SwatchYellow600 = value; }
        /// <summary>
        /// Example: after SwatchYellow500 = someBrush, every later read returns someBrush, and
        /// "#E9B949" is never passed to CreateBrush unless the property is first set back to null.
        /// If the setter runs before any read, CreateBrush is skipped entirely for this entry.
        /// </summary>
        public static Brush SwatchYellow500 { get => _SwatchYellow500 ?? (_SwatchYellow500 = CreateBrush("#E9B949")); set => _SwatchYellow500 = value; }
        public static Brush SwatchYellow400 { get => _SwatchYellow400 ?? (_SwatchYellow400 = CreateBrush("#F7D070")); set => _SwatchYellow400 = value; }
        public static Brush SwatchYellow300 { get => _SwatchYellow300 ?? (_SwatchYellow300 = CreateBrush("#F9DA8B")); set => _SwatchYellow300 = value; }
        public static Brush SwatchYellow200 { get => _SwatchYellow200 ?? (_SwatchYellow200 = CreateBrush("#F8E3A3")); set => _SwatchYellow200 = value; }
        public static Brush SwatchYellow100 { get => _SwatchYellow100 ?? (_SwatchYellow100 = CreateBrush("#FCEFC7")); set => _SwatchYellow100 = value; }
        public static Brush SwatchYellow000 { get => _SwatchYellow000 ?? (_SwatchYellow000 = CreateBrush("#FFFAEB")); set => _SwatchYellow000 = value; }
        /// <summary>
        /// Vivid entries are separate properties with their own strings and fields. Nothing links
        /// SwatchYellowVivid900 to SwatchYellow900, so replacing or resetting one leaves the other
        /// as it was.
        /// </summary>
        public static Brush SwatchYellowVivid900 { get => _SwatchYellowVivid900 ?? (_SwatchYellowVivid900 = CreateBrush("#8D2B0B")); set => _SwatchYellowVivid900 = value; }
        public static Brush SwatchYellowVivid800 { get => _SwatchYellowVivid800 ?? (_SwatchYellowVivid800 = CreateBrush("#B44D12")); set => _SwatchYellowVivid800 = value; }
        public static Brush SwatchYellowVivid700 { get => _SwatchYellowVivid700 ?? (_SwatchYellowVivid700 = CreateBrush("#CB6E17")); set => _SwatchYellowVivid700 = value; }
        public static Brush SwatchYellowVivid600 { get => _SwatchYellowVivid600 ?? (_SwatchYellowVivid600 = CreateBrush("#DE911D")); set => _SwatchYellowVivid600 = value; }
        public static Brush SwatchYellowVivid500 { get => _SwatchYellowVivid500 ?? (_SwatchYellowVivid500 = CreateBrush("#F0B429")); set => _SwatchYellowVivid500 = value; }
        public static Brush SwatchYellowVivid400 { get => _SwatchYellowVivid400 ?? (_SwatchYellowVivid400 = CreateBrush("#F7C948")); set => _SwatchYellowVivid400 = value; }
        public static Brush SwatchYellowVivid300 { get => _SwatchYellowVivid300 ?? (_SwatchYellowVivid300 = CreateBrush("#FADB5F")); set => _SwatchYellowVivid300 = value; }
        public static Brush SwatchYellowVivid200 { get => _SwatchYellowVivid200 ?? (_SwatchYellowVivid200 = CreateBrush("#FCE588")); set => _SwatchYellowVivid200 = value; }
        public static Brush SwatchYellowVivid100 { get => _SwatchYellowVivid100 ?? (_SwatchYellowVivid100 = CreateBrush("#FFF3C4")); set => _SwatchYellowVivid100 = value; }
        public static Brush SwatchYellowVivid000 { get => _SwatchYellowVivid000 ?? (_SwatchYellowVivid000 = CreateBrush("#FFFBEA")); set => _SwatchYellowVivid000 = value; }
        /// <summary>
        /// The hex literal is the only per-entry data. When adding or editing an entry, the
        /// getter's null check, its assignment and the setter must all name the same field. If they
        /// differ, reads and writes go to different storage, and a value that was set would not be
        /// returned.
        /// </summary>
        public static Brush SwatchLimeGreen900 { get => _SwatchLimeGreen900 ?? (_SwatchLimeGreen900 = CreateBrush("#2B4005")); set => _SwatchLimeGreen900 = value; }
        public static Brush SwatchLimeGreen800 { get => _SwatchLimeGreen800 ?? (_SwatchLimeGreen800 = CreateBrush("#42600C")); set => _SwatchLimeGreen800 = value; }
        public static Brush SwatchLimeGreen700 { get => _SwatchLimeGreen700 ?? (_SwatchLimeGreen700 = CreateBrush("#507712")); set => _SwatchLimeGreen700 = value; }
        public static Brush SwatchLimeGreen600 { get => _SwatchLimeGreen600 ?? (_SwatchLimeGreen600 = CreateBrush("#63921A")); set => _SwatchLimeGreen600 = value; }
        public static Brush SwatchLimeGreen500 { get => _SwatchLimeGreen500 ?? (_SwatchLimeGreen500 = CreateBrush("#7BB026")); set => _SwatchLimeGreen500 = value; }
        public static Brush SwatchLimeGreen400 { get => _SwatchLimeGreen400 ?? (_SwatchLimeGreen400 = CreateBrush("#94C843")); set => _SwatchLimeGreen400 = value; }
        public static Brush SwatchLimeGreen300 { get => _SwatchLimeGreen300 ?? (_SwatchLimeGreen300 = CreateBrush("#ABDB5E")); set => _SwatchLimeGreen300 = value; }
        public static Brush SwatchLimeGreen200 { get => _SwatchLimeGreen200 ?? (_SwatchLimeGreen200 = CreateBrush("#C7EA8F")); set => _SwatchLimeGreen200 = value; }
        public static Brush SwatchLimeGreen100 { get => _SwatchLimeGreen100 ?? (_SwatchLimeGreen100 = CreateBrush("#E2F7C2")); set => _SwatchLimeGreen100 = value; }
        public static Brush SwatchLimeGreen000 { get => _SwatchLimeGreen000 ?? (_SwatchLimeGreen000 = CreateBrush("#F2FDE0")); set => _SwatchLimeGreen000 = value; }
        /// <summary>
        /// Each literal passed to CreateBrush here has the #RRGGBB shape, six hex digits with no
        /// alpha pair. A new entry that keeps this shape stays consistent with the rest of the
        /// table.
        /// </summary>
        public static Brush SwatchLimeGreenVivid900 { get => _SwatchLimeGreenVivid900 ?? (_SwatchLimeGreenVivid900 = CreateBrush("#1E5303")); set => _SwatchLimeGreenVivid900 = value; }
        public static Brush SwatchLimeGreenVivid800 { get => _SwatchLimeGreenVivid800 ?? (_SwatchLimeGreenVivid800 = CreateBrush("#2E7B06")); set => _SwatchLimeGreenVivid800 = value; }
        public static Brush SwatchLimeGreenVivid700 { get => _SwatchLimeGreenVivid700 ?? (_SwatchLimeGreenVivid700 = CreateBrush("#399709")); set => _SwatchLimeGreenVivid700 = value; }
        public static Brush SwatchLimeGreenVivid600 { get => _SwatchLimeGreenVivid600 ?? (_SwatchLimeGreenVivid600 = CreateBrush("#5CB70B")); set => _SwatchLimeGreenVivid600 = value; }
        public static Brush SwatchLimeGreenVivid500 { get => _SwatchLimeGreenVivid500 ?? (_SwatchLimeGreenVivid500 = CreateBrush("#6CD410")); set => _SwatchLimeGreenVivid500 = value; }
        public static Brush SwatchLimeGreenVivid400 { get => _SwatchLimeGreenVivid400 ?? (_SwatchLimeGreenVivid400 = CreateBrush("#8DED2D")); set => _SwatchLimeGreenVivid400 = value; }
        public static Brush SwatchLimeGreenVivid300 { get => _SwatchLimeGreenVivid300 ?? (_SwatchLimeGreenVivid300 = CreateBrush("#AFF75C")); set => _SwatchLimeGreenVivid300 = value; }
        public static Brush SwatchLimeGreenVivid200 { get => _SwatchLimeGreenVivid200 ?? (_SwatchLimeGreenVivid200 = CreateBrush("#CAFF84")); set => _SwatchLimeGreenVivid200 = value; }
        public static Brush SwatchLimeGreenVivid100 { get => _SwatchLimeGreenVivid100 ?? (_SwatchLimeGreenVivid100 = CreateBrush("#E6FFBF")); set => _SwatchLimeGreenVivid100 = value; }
        public static Brush SwatchLimeGreenVivid000 { get => _SwatchLimeGreenVivid000 ?? (_SwatchLimeGreenVivid000 = CreateBrush("#F8FFED")); set => _SwatchLimeGreenVivid000 = value; }
        /// <summary>
        /// Readers receive the cached instance itself rather than a per-call object. Every caller
        /// of SwatchGreen900 therefore shares one brush until the property is set again.
        /// </summary>
        public static Brush SwatchGreen900 { get => _SwatchGreen900 ?? (_SwatchGreen900 = CreateBrush("#05400A")); set => _SwatchGreen900 = value; }
        public static Brush SwatchGreen800 { get => _SwatchGreen800 ?? (_SwatchGreen800 = CreateBrush("#0E5814")); set => _SwatchGreen800 = value; }
        public static Brush SwatchGreen700 { get => _SwatchGreen700 ?? (_SwatchGreen700 = CreateBrush("#207227")); set => _SwatchGreen700 = value; }
        public static Brush SwatchGreen600 { get => _SwatchGreen600 ?? (_SwatchGreen600 = CreateBrush("#2F8132")); set => _SwatchGreen600 = value; }
        /// <summary>
        /// Reads and writes go through the same static field with no locking. The cached value is
        /// whatever was last stored, whether that came from a first read or from the setter.
        /// </summary>
        public static Brush SwatchGreen500 { get => _SwatchGreen500 ?? (_SwatchGreen500 = CreateBrush("#3F9142")); set => _SwatchGreen500 = value; }
        public static Brush SwatchGreen400 { get => _SwatchGreen400 ?? (_SwatchGreen400 = CreateBrush("#57AE5B")); set => _SwatchGreen400 = value; }
        public static Brush SwatchGreen300 { get => _SwatchGreen300 ?? (_SwatchGreen300 = CreateBrush("#7BC47F")); set => _SwatchGreen300 = value; }
        public static Brush SwatchGreen200 { get => _SwatchGreen200 ?? (_SwatchGreen200 = CreateBrush("#A3D9A5")); set => _SwatchGreen200 = value; }
        public static Brush SwatchGreen100 { get => _SwatchGreen100 ?? (_SwatchGreen100 = CreateBrush("#C1EAC5")); set => _SwatchGreen100 = value; }
        public static Brush SwatchGreen000 { get => _SwatchGreen000 ?? (_SwatchGreen000 = CreateBrush("#E3F9E5")); set => _SwatchGreen000 = value; }
        public static Brush SwatchGreenVivid900 { get => _SwatchGreenVivid900 ?? (_SwatchGreenVivid900 = CreateBrush("#014807")); set => _SwatchGreenVivid900 = value; }
        public static Brush SwatchGreenVivid800 { get => _SwatchGreenVivid800 ?? (_SwatchGreenVivid800 = CreateBrush("#07600E")); set => _SwatchGreenVivid800 = value; }
        public static Brush SwatchGreenVivid700 { get => _SwatchGreenVivid700 ?? (_SwatchGreenVivid700 = CreateBrush("#0E7817")); set => _SwatchGreenVivid700 = value; }
        public static Brush SwatchGreenVivid600 { get => _SwatchGreenVivid600 ?? (_SwatchGreenVivid600 = CreateBrush("#0F8613")); set => _SwatchGreenVivid600 = value; }
        public static Brush SwatchGreenVivid500 { get => _SwatchGreenVivid500 ?? (_SwatchGreenVivid500 = CreateBrush("#18981D")); set => _SwatchGreenVivid500 = value; }
        public static Brush SwatchGreenVivid400 { get => _SwatchGreenVivid400 ?? (_SwatchGreenVivid400 = CreateBrush("#31B237")); set => _SwatchGreenVivid400 = value; }
        public static Brush SwatchGreenVivid300 { get => _SwatchGreenVivid300 ?? (_SwatchGreenVivid300 = CreateBrush("#51CA58")); set => _SwatchGreenVivid300 = value; }
        public static Brush SwatchGreenVivid200 { get => _SwatchGreenVivid200 ?? (_SwatchGreenVivid200 = CreateBrush("#91E697")); set => _SwatchGreenVivid200 = value; }
        public static Brush SwatchGreenVivid100 { get => _SwatchGreenVivid100 ?? (_SwatchGreenVivid100 = CreateBrush("#C1F2C7")); set => _SwatchGreenVivid100 = value; }
        /// <summary>
        /// SwatchGreenVivid000 passes the same string, "#E3F9E5", as SwatchGreen000 but caches in a
        /// separate field. Each property therefore calls CreateBrush on its own first read, and
        /// setting one leaves the other untouched.
        /// </summary>
        public static Brush SwatchGreenVivid000 { get => _SwatchGreenVivid000 ?? (_SwatchGreenVivid000 = CreateBrush("#E3F9E5")); set => _SwatchGreenVivid000 = value; }
        /// <summary>
        /// Creation happens only inside a getter, so a swatch that is never read never causes a
        /// CreateBrush call. The cost of building brushes is paid only for the entries actually
        /// used.
        /// </summary>
        public static Brush SwatchTeal900 { get => _SwatchTeal900 ?? (_SwatchTeal900 = CreateBrush("#014D40")); set => _SwatchTeal900 = value; }
        public static Brush SwatchTeal800 { get => _SwatchTeal800 ?? (_SwatchTeal800 = CreateBrush("#0C6B58")); set => _SwatchTeal800 = value; }
        public static Brush SwatchTeal700 { get => _SwatchTeal700 ?? (_SwatchTeal700 = CreateBrush("#147D64")); set => _SwatchTeal700 = value; }
        public static Brush SwatchTeal600 { get => _SwatchTeal600 ?? (_SwatchTeal600 = CreateBrush("#199473")); set => _SwatchTeal600 = value; }
        public static Brush SwatchTeal500 { get => _SwatchTeal500 ?? (_SwatchTeal500 = CreateBrush("#27AB83")); set => _SwatchTeal500 = value; }
        public static Brush SwatchTeal400 { get => _SwatchTeal400 ?? (_SwatchTeal400 = CreateBrush("#3EBD93")); set => _SwatchTeal400 = value; }
        public static Brush SwatchTeal300 { get => _SwatchTeal300 ?? (_SwatchTeal300 = CreateBrush("#65D6AD")); set => _SwatchTeal300 = value; }
        public static Brush SwatchTeal200 { get => _SwatchTeal200 ?? (_SwatchTeal200 = CreateBrush("#8EEDC7")); set => _SwatchTeal200 = value; }
        public static Brush SwatchTeal100 { get => _SwatchTeal100 ?? (_SwatchTeal100 = CreateBrush("#C6F7E2")); set => _SwatchTeal100 = value; }
        public static Brush SwatchTeal000 { get => _SwatchTeal000 ?? (_SwatchTeal000 = CreateBrush("#EFFCF6")); set => _SwatchTeal000 = value; }
        /// <summary>
        /// If CreateBrush returned null, the assignment would store null and the getter would
        /// return it. The field would still be null afterwards, so the next read of
        /// SwatchTealVivid900 would call CreateBrush again rather than keep the empty result.
        /// </summary>
        public static Brush SwatchTealVivid900 { get => _SwatchTealVivid900 ?? (_SwatchTealVivid900 = CreateBrush("#004440")); set => _SwatchTealVivid900 = value; }
        public static Brush SwatchTealVivid800 { get => _SwatchTealVivid800 ?? (_SwatchTealVivid800 = CreateBrush("#016457")); set => _SwatchTealVivid800 = value; }
        public static Brush SwatchTealVivid700 { get => _SwatchTealVivid700 ?? (_SwatchTealVivid700 = CreateBrush("#048271")); set => _SwatchTealVivid700 = value; }
        public static Brush SwatchTealVivid600 { get => _SwatchTealVivid600 ?? (_SwatchTealVivid600 = CreateBrush("#079A82")); set => _SwatchTealVivid600 = value; }
        /// <summary>
        /// The setter does not compare the new value with the current one. Assigning the brush
        /// already stored just rewrites the field and has no other effect.
        /// </summary>
        public static Brush SwatchTealVivid500 { get => _SwatchTealVivid500 ?? (_SwatchTealVivid500 = CreateBrush("#17B897")); set => _SwatchTealVivid500 = value; }
        public static Brush SwatchTealVivid400 { get => _SwatchTealVivid400 ?? (_SwatchTealVivid400 = CreateBrush("#2DCCA7")); set => _SwatchTealVivid400 = value; }
        public static Brush SwatchTealVivid300 { get => _SwatchTealVivid300 ?? (_SwatchTealVivid300 = CreateBrush("#5FE3C0")); set => _SwatchTealVivid300 = value; }
        public static Brush SwatchTealVivid200 { get => _SwatchTealVivid200 ?? (_SwatchTealVivid200 = CreateBrush("#8EEDD1")); set => _SwatchTealVivid200 = value; }
        public static Brush SwatchTealVivid100 { get => _SwatchTealVivid100 ?? (_SwatchTealVivid100 = CreateBrush("#C6F7E9")); set => _SwatchTealVivid100 = value; }
        public static Brush SwatchTealVivid000 { get => _SwatchTealVivid000 ?? (_SwatchTealVivid000 = CreateBrush("#F0FCF9")); set => _SwatchTealVivid000 = value; }
        /// <summary>
        /// Reading through the property is the only path shown that triggers creation. Code that
        /// touched _SwatchCyan900 directly would see null until this property had been read or set
        /// once.
        /// </summary>
        public static Brush SwatchCyan900 { get => _SwatchCyan900 ?? (_SwatchCyan900 = CreateBrush("#044E54")); set => _SwatchCyan900 = value; }
        public static Brush SwatchCyan800 { get => _SwatchCyan800 ?? (_SwatchCyan800 = CreateBrush("#0A6C74")); set => _SwatchCyan800 = value; }
        public static Brush SwatchCyan700 { get => _SwatchCyan700 ?? (_SwatchCyan700 = CreateBrush("#0E7C86")); set => _SwatchCyan700 = value; }
        public static Brush SwatchCyan600 { get => _SwatchCyan600 ?? (_SwatchCyan600 = CreateBrush("#14919B")); set => _SwatchCyan600 = value; }
        public static Brush SwatchCyan500 { get => _SwatchCyan500 ?? (_SwatchCyan500 = CreateBrush("#2CB1BC")); set => _SwatchCyan500 = value; }
        /// <summary>
        /// Each getter and setter touches only its own field and passes only its own literal.
        /// Editing one entry's string therefore affects only the brush built for that entry, and
        /// only when its field is null at read time.
        /// </summary>
        public static Brush SwatchCyan400 { get => _SwatchCyan400 ?? (_SwatchCyan400 = CreateBrush("#38BEC9")); set => _SwatchCyan400 = value; }
        public static Brush SwatchCyan300 { get => _SwatchCyan300 ?? (_SwatchCyan300 = CreateBrush("#54D1DB")); set => _SwatchCyan300 = value; }
        public static Brush SwatchCyan200 { get => _SwatchCyan200 ?? (_SwatchCyan200 = CreateBrush("#87EAF2")); set => _SwatchCyan200 = value; }
        public static Brush SwatchCyan100 { get => _SwatchCyan100 ?? (_SwatchCyan100 = CreateBrush("#BEF8FD")); set => _SwatchCyan100 = value; }
        /// <summary>
        /// Both accessors are public, so any code that can see Brushes can replace this brush. A
        /// reader that stored the earlier brush before the replacement keeps that old reference;
        /// only reads made after the set receive the new one.
        /// </summary>
        public static Brush SwatchCyan000 { get => _SwatchCyan000 ?? (_SwatchCyan000 = CreateBrush("#E0FCFF")); set => _SwatchCyan000 = value; }
    }
}
