/*
 * Lazily loads named WPF resource dictionaries from XAML files compiled into the
 * ixdeMex.Framework.WPF assembly and caches each one for the life of the application domain. Each
 * public static property pairs with one private static field and one component path, and its
 * getter passes that field by reference to EnsureLoaded. The first read of a property builds a
 * ResourceDictionary from a pack URI and stores it in the field. Every later read returns that
 * same instance. No dictionary is loaded until its property is read.
 */
using System;
using System.Windows;

namespace ixdeMex.Framework.WPF.Styles
{
    /// <summary>
    /// This class contains resource dictionaries named after xaml files in the project.
    /// </summary>
    public sealed class NamedStyles {

        // ScrollViewer is our standard styled scroll viewer 
        static ResourceDictionary _DefaultScrollViewer;
        public static ResourceDictionary DefaultScrollViewer { get { return EnsureLoaded(ref _DefaultScrollViewer, "/Styles/Default/ScrollViewer.xaml"); } }

        /// <summary>
        /// Stays null until Effects is first read. Only EnsureLoaded assigns it.
        /// </summary>
        static ResourceDictionary _Effects;
        public static ResourceDictionary Effects { get { return EnsureLoaded(ref _Effects, "/Styles/Effects.xaml"); } }

        static ResourceDictionary _Common;
        /// <summary>
        /// Reading Common parses the whole XAML file at that moment, so the load cost falls on the
        /// first caller rather than on class initialization.
        /// </summary>
        public static ResourceDictionary Common { get { return EnsureLoaded(ref _Common, "/Styles/Common.xaml"); } }

        static ResourceDictionary _ContentPresenterStyles;
        public static ResourceDictionary ContentPresenterStyles { get { return EnsureLoaded(ref _ContentPresenterStyles, "/Styles/ContentPresenterStyles.xaml"); } }
        
        static ResourceDictionary _MaterialControlStyles;
        public static ResourceDictionary MaterialControlStyles { get { return EnsureLoaded(ref _MaterialControlStyles, "/Styles/MaterialControlStyles.xaml"); } }

        static ResourceDictionary _CalendarControlStyles;
        /// <summary>
        /// The path must start with a slash because EnsureLoaded appends it directly after
        /// "component". Without the slash, "Controls/Calendar/..." would become
        /// "componentControls/Calendar/..." and would no longer name the file.
        /// </summary>
        public static ResourceDictionary CalendarControlStyles { get { return EnsureLoaded(ref _CalendarControlStyles, "/Controls/Calendar/CalendarControlStyles.xaml"); } }

        static ResourceDictionary _CircleButton;
        public static ResourceDictionary CircleButton { get { return EnsureLoaded(ref _CircleButton, "/Controls/Button/NamedStyles/CircleButton.xaml"); } }

        static ResourceDictionary _RoundedButton;
        /// <summary>
        /// The ButtonStyles property caches its dictionary in the field named _RoundedButton.
        /// Renaming either one means keeping this pair in step.
        /// </summary>
        public static ResourceDictionary ButtonStyles { get { return EnsureLoaded(ref _RoundedButton, "/Styles/ButtonStyles.xaml"); } }

        static ResourceDictionary _CircleCheckBox;
        /// <summary>
        /// Every consumer that reads CircleCheckBox gets the same dictionary object. Anything added
        /// to or removed from it is therefore seen by every place it was merged.
        /// </summary>
        public static ResourceDictionary CircleCheckBox { get { return EnsureLoaded(ref _CircleCheckBox, "/Controls/CheckBox/NamedStyles/CircleCheckBox.xaml"); } }
        
        static ResourceDictionary _CircleListBox;
        public static ResourceDictionary CircleListBox { get { return EnsureLoaded(ref _CircleListBox, "/Controls/ListBox/NamedStyles/CircleListBox.xaml"); } }

        static ResourceDictionary _CountLabel;
        public static ResourceDictionary CountLabel { get { return EnsureLoaded(ref _CountLabel, "/Controls/Label/NamedStyles/CountLabel.xaml"); } }

        static ResourceDictionary _IconButton;
        public static ResourceDictionary IconButton { get { return EnsureLoaded(ref _IconButton, "/Controls/Button/NamedStyles/IconButton.xaml"); } }
        
        static ResourceDictionary _OutlineButton;
        public static ResourceDictionary OutlineButton { get { return EnsureLoaded(ref _OutlineButton, "/Controls/Button/NamedStyles/OutlineButton.xaml"); } }
        
        static ResourceDictionary _InlineComboBox;
        public static ResourceDictionary InlineComboBox { get { return EnsureLoaded(ref _InlineComboBox, "/Controls/ComboBox/NamedStyles/InlineComboBox.xaml"); } }
        
        static ResourceDictionary _UnitsComboBox;
        public static ResourceDictionary UnitsComboBox { get { return EnsureLoaded(ref _UnitsComboBox, "/Controls/ComboBox/NamedStyles/UnitsComboBox.xaml"); } }
        
        static ResourceDictionary _IconColorPicker;
        public static ResourceDictionary IconColorPicker { get { return EnsureLoaded(ref _IconColorPicker, "/Controls/ColorPicker/NamedStyles/IconColorPicker.xaml"); } }
        
        static ResourceDictionary _HeaderListBox;
        public static ResourceDictionary HeaderListBox { get { return EnsureLoaded(ref _HeaderListBox, "/Controls/ListBox/NamedStyles/HeaderListBox.xaml"); } }
        
        static ResourceDictionary _IconSelectorListBox;
        public static ResourceDictionary IconSelectorListBox { get { return EnsureLoaded(ref _IconSelectorListBox, "/Controls/ListBox/NamedStyles/IconSelectorListBox.xaml"); } }

        static ResourceDictionary _ContentPresenterListBox;
        /// <summary>
        /// Each property needs a field of its own. If two properties shared one field, whichever
        /// was read first would fill it, and because EnsureLoaded only loads while the field is
        /// null, both properties would then return that first dictionary.
        /// </summary>
        public static ResourceDictionary ContentPresenterListBox { get { return EnsureLoaded(ref _ContentPresenterListBox, "/Controls/ListBox/NamedStyles/ContentPresenterListBox.xaml"); } }
        


        static ResourceDictionary _DataGridControlStyles;
        /// <summary>
        /// The path points at a control-level style file under /Controls/DataGrid rather than at a
        /// named-style subfolder. The loading rule is the same, since only the string differs.
        /// </summary>
        public static ResourceDictionary DataGridControlStyles { get { return EnsureLoaded(ref _DataGridControlStyles, "/Controls/DataGrid/DataGridControlStyles.xaml"); } }     
      
        static ResourceDictionary _DropDownButtonControlStyles;
        public static ResourceDictionary DropDownButtonControlStyles { get { return EnsureLoaded(ref _DropDownButtonControlStyles, "/Controls/DropDownButton/DropDownButtonControlStyles.xaml"); } }
        
        static ResourceDictionary _LinkButton;
        public static ResourceDictionary LinkButton { get { return EnsureLoaded(ref _LinkButton, "/Controls/Button/NamedStyles/LinkButtonStyle.xaml"); } }
        
        static ResourceDictionary _NavButton;
        public static ResourceDictionary NavButton { get { return EnsureLoaded(ref _NavButton, "/Controls/Button/NamedStyles/NavButtonStyle.xaml"); } }
        
        static ResourceDictionary _NavBarControlStyles;
        public static ResourceDictionary NavBarControlStyles { get { return EnsureLoaded(ref _NavBarControlStyles, "/Controls/NavBar/NavBarControlStyles.xaml"); } }
       
        static ResourceDictionary _StatusLabels;
        public static ResourceDictionary StatusLabels { get { return EnsureLoaded(ref _StatusLabels, "/Controls/Label/NamedStyles/StatusLabels.xaml"); } }

        static ResourceDictionary _DragDropListBox;
        public static ResourceDictionary DragDropListBox { get { return EnsureLoaded(ref _DragDropListBox, "/Controls/ListBox/NamedStyles/DragDropListBoxStyle.xaml"); } }

        static ResourceDictionary _ButtonListBox;
        public static ResourceDictionary ButtonListBox { get { return EnsureLoaded(ref _ButtonListBox, "/Controls/ListBox/NamedStyles/ButtonListBoxStyle.xaml"); } }

        static ResourceDictionary _CheckListBox;
        public static ResourceDictionary CheckListBox { get { return EnsureLoaded(ref _CheckListBox, "/Controls/ListBox/NamedStyles/CheckListBoxStyle.xaml"); } }

        static ResourceDictionary _CheckSelectorListBox;
        /// <summary>
        /// As with the other properties, an empty or missing file shows up only when this property
        /// is first read, not when the class is loaded.
        /// </summary>
        public static ResourceDictionary CheckSelectorListBox { get { return EnsureLoaded(ref _CheckSelectorListBox, "/Controls/ListBox/NamedStyles/CheckSelectorListBox.xaml"); } }

        static ResourceDictionary _MaterialTabListBox;
        public static ResourceDictionary MaterialTabListBox { get { return EnsureLoaded(ref _MaterialTabListBox, "/Controls/ListBox/NamedStyles/MaterialTabListBox.xaml"); } }

        static ResourceDictionary _RadioListBox;
        public static ResourceDictionary RadioListBox { get { return EnsureLoaded(ref _RadioListBox, "/Controls/ListBox/NamedStyles/RadioListBoxStyle.xaml"); } }

        static ResourceDictionary _SelectorListBox;
        public static ResourceDictionary SelectorListBox { get { return EnsureLoaded(ref _SelectorListBox, "/Controls/ListBox/NamedStyles/SelectorListBoxStyle.xaml"); } }

        static ResourceDictionary _TilesListBox;
        public static ResourceDictionary TilesListBox { get { return EnsureLoaded(ref _TilesListBox, "/Controls/ListBox/NamedStyles/TilesListBoxStyle.xaml"); } }
        
        static ResourceDictionary _TabControlStyles;
        /// <summary>
        /// TabControlStyles and the tab-control named styles below it are separate caches. Loading
        /// one does not load the others.
        /// </summary>
        public static ResourceDictionary TabControlStyles { get { return EnsureLoaded(ref _TabControlStyles, "/Controls/TabControl/TabControlStyles.xaml"); } }

        static ResourceDictionary _IOSTabControl;
        public static ResourceDictionary IOSTabControl { get { return EnsureLoaded(ref _IOSTabControl, "/Controls/TabControl/NamedStyles/IOSTabControl.xaml"); } }

        static ResourceDictionary _IconTabControl;
        public static ResourceDictionary IconTabControl { get { return EnsureLoaded(ref _IconTabControl, "/Controls/TabControl/NamedStyles/IconTabControl.xaml"); } }


        static ResourceDictionary _MaterialTabControl;
        public static ResourceDictionary MaterialTabControl { get { return EnsureLoaded(ref _MaterialTabControl, "/Controls/TabControl/NamedStyles/MaterialTabControl.xaml"); } }
        
        static ResourceDictionary _RadioTabControl;
        public static ResourceDictionary RadioTabControl { get { return EnsureLoaded(ref _RadioTabControl, "/Controls/TabControl/NamedStyles/RadioTabControl.xaml"); } }

        static ResourceDictionary _ExplorerTreeView;
        public static ResourceDictionary ExplorerTreeView { get { return EnsureLoaded(ref _ExplorerTreeView, "/Controls/TreeView/NamedStyles/ExplorerTreeView.xaml"); } }

        static ResourceDictionary _TabSidebar;
        public static ResourceDictionary TabSidebar { get { return EnsureLoaded(ref _TabSidebar, "/Controls/Sidebar/NamedStyles/TabSidebar.xaml"); } }

        static ResourceDictionary _SearchTextBox;
        public static ResourceDictionary SearchTextBox { get { return EnsureLoaded(ref _SearchTextBox, "/Controls/TextBox/NamedStyles/SearchTextBoxStyle.xaml"); } }

        static ResourceDictionary _SwitchToggleButton;
        public static ResourceDictionary SwitchToggleButton { get { return EnsureLoaded(ref _SwitchToggleButton, "/Controls/ToggleButton/NamedStyles/SwitchToggleButton.xaml"); } }

        static ResourceDictionary _IconToolbar;
        public static ResourceDictionary IconToolbar { get { return EnsureLoaded(ref _IconToolbar, "/Controls/Toolbar/NamedStyles/IconToolbar.xaml"); } }

        static ResourceDictionary _SecondaryToolbar;
        public static ResourceDictionary SecondaryToolbar { get { return EnsureLoaded(ref _SecondaryToolbar, "/Controls/Toolbar/NamedStyles/SecondaryToolbar.xaml"); } }

        static ResourceDictionary _ShadowScrollViewer;
        /// <summary>
        /// This cache is separate from DefaultScrollViewer, since it loads a file from
        /// /Styles/Named/ instead of /Styles/Default/.
        /// </summary>
        public static ResourceDictionary ShadowScrollViewer { get { return EnsureLoaded(ref _ShadowScrollViewer, "/Styles/Named/ShadowScrollViewer.xaml"); } }

        static ResourceDictionary _ToolbarControlStyles;
        public static ResourceDictionary ToolbarControlStyles { get { return EnsureLoaded(ref _ToolbarControlStyles, "/Controls/Toolbar/ToolbarControlStyles.xaml"); } }
        
        static ResourceDictionary _TokenFieldControlStyles;
        public static ResourceDictionary TokenFieldControlStyles { get { return EnsureLoaded(ref _TokenFieldControlStyles, "/Controls/TokenField/TokenFieldControlStyles.xaml"); } }

        static ResourceDictionary _TileViewControlStyles;
        public static ResourceDictionary TileViewControlStyles { get { return EnsureLoaded(ref _TileViewControlStyles, "/Controls/TileVIew/TileViewControlStyles.xaml"); } }

        static ResourceDictionary _FlyoutControlStyles;
        /// <summary>
        /// To add another dictionary, declare a new static field plus a property that passes that
        /// field and the file's path, beginning with a slash, to EnsureLoaded.
        /// </summary>
        public static ResourceDictionary FlyoutControlStyles { get { return EnsureLoaded(ref _FlyoutControlStyles, "/Controls/Flyout/FlyoutControlStyles.xaml"); } }

        /// <summary>
        /// The private constructor stops instances from being created. All state and access go
        /// through the static members.
        /// </summary>
        private NamedStyles() { }

        /// <summary>
        /// The ref parameter lets this one helper write into whichever static field the calling
        /// property owns. It returns either the cached dictionary or a newly loaded one.
        /// </summary>
        private static ResourceDictionary EnsureLoaded(ref ResourceDictionary variable, string path)
        {
            // A null field is the only trigger for loading, and no shown code resets a field to
            // null, so a dictionary is never reloaded once stored. The new dictionary is assigned
            // to the field only after its object initializer finishes. If setting Source throws,
            // the field stays null and the next read tries to load again.
            if (variable == null)
                variable = new ResourceDictionary { Source = new Uri(string.Format("pack://application:,,,/ixdeMex.Framework.WPF;component{0}", path), UriKind.RelativeOrAbsolute) };

            // Returns the instance held in the field, which is the same object on every call after
            // the first successful load.
            return variable;
        }
    }
}
