/*
 * Base for actions that save something to a file. When triggered, it shows a save dialog and, if
 * the user confirms, awaits the subclass's SaveAsync with the chosen path. Subclasses supply the
 * dialog filter through GetFilter, and can render a visual to a bitmap with GetBitmap, which
 * raises the read-only IsExporting flag on that visual while rendering. Target, FileName and Title
 * are bindable; FileName and Title pre-fill the dialog, and nothing happens unless Target is set.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using System.Windows.Interactivity;
using System.Windows.Media.Imaging;
using Microsoft.Win32;

namespace ixdeMex.Framework.WPF.Interactivity
{

public abstract class ExportActionBase : TriggerAction<FrameworkElement>
{

    protected abstract string GetFilter();

    protected abstract Task SaveAsync( string fileName );

    /// <summary>
    /// The key stays private and its setter protected, so only this class and its subclasses can
    /// change IsExporting, while anyone can read it.
    /// </summary>
    private static readonly DependencyPropertyKey IsExportingPropertyKey = DependencyProperty.RegisterAttachedReadOnly(
        "IsExporting",
        typeof( bool ),
        typeof( ExportActionBase ),
        new FrameworkPropertyMetadata( false )
    );

    public static DependencyProperty IsExportingProperty = IsExportingPropertyKey.DependencyProperty;

    public static bool GetIsExporting( DependencyObject d ) => Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean( d.GetValue( IsExportingProperty ) );

    protected static void SetIsExporting( DependencyObject d, bool value ) => d.SetValue( IsExportingPropertyKey, value );

    public static readonly DependencyProperty TargetProperty = DependencyProperty.Register(
        "Target",
        typeof( FrameworkElement ),
        typeof( ExportActionBase ),
        new PropertyMetadata( null )
    );

    public static readonly DependencyProperty FileNameProperty = DependencyProperty.Register(
        "FileName",
        typeof( string ),
        typeof( ExportActionBase ),
        new PropertyMetadata( null )
    );

    public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
        "Title",
        typeof( string ),
        typeof( ExportActionBase ),
        new PropertyMetadata( null )
    );

    public FrameworkElement Target
    {
        get => (FrameworkElement) this.GetValue( TargetProperty );
        set => this.SetValue( TargetProperty, value );
    }

    public string FileName
    {
        get => (string) this.GetValue( FileNameProperty );
        set => this.SetValue( FileNameProperty, value );
    }

    public string Title
    {
        get => (string) this.GetValue( TitleProperty );
        set => this.SetValue( TitleProperty, value );
    }

    protected async override void Invoke( object parameter )
    {
        if( this.Target == null )
        {
            return;
        }

        // Clears mouse capture before the modal dialog opens, so no element keeps capture while
        // the dialog is shown.
        System.Windows.Input.Mouse.Capture( null );

        try
        {
            var dlg = new Microsoft.Win32.SaveFileDialog()
                {
                    Filter = this.GetFilter(),
                    Title  = this.Title,
                    FileName = this.FileName
                };

            var win  = Application.Current.MainWindow;

            // ShowDialog returns a nullable bool; only an explicit true, from the user confirming,
            // leads to saving.
            if( dlg.ShowDialog( win )==true )
            {
                await SaveAsync( dlg.FileName );
            }
        }
        catch( Exception ex )
        {
            // Exceptions from the dialog or from SaveAsync are recorded and cleared here, so they
            // do not reach the trigger.
            Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError( ex );
            var actionEx = ex;
            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
        }
    }

    protected BitmapSource GetBitmap( Visual target, double width, double height )
    {
        SetIsExporting( target, true );

        // Math.Round uses banker's rounding, so a width of 100.5 becomes 100 and 101.5 becomes
        // 102; checked turns a size beyond int range into an OverflowException.
        var img = new RenderTargetBitmap(
            checked( (int) Math.Round( width ) ),
            checked( (int) Math.Round( height ) ),
            96.0, 96.0,
            PixelFormats.Default );

        img.Render( target );

        // Freezing makes the bitmap immutable, so it can be used from threads other than the one
        // that rendered it.
        img.Freeze();
        SetIsExporting( target, false );

        return img;
    }


}

}
