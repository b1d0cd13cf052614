namespace ixdeMex.Framework.WPF.Styles
{
  /// <summary>
  /// Contains Brushes for design of Brands Applications
  /// </summary>
  /// <remarks>
  /// PURPOSE
  /// 
  /// Brushes objects are used to paint the background within a Shape, the text of a TextBlock, the content of a Control, or anything else you can think up. 
  /// There are different types of brushes you can use, like a SolidColorBrush that paints everything a single color, or a ImageBrush that paints with an image etc.
  /// you have created a Brush object, you can use it to paint an area on your screen.
  /// 
  /// Main Features
  /// 
  /// - a large spectrum of colors to design with the brands design guideline (highly recommended)
  /// - convienience in design (intellisense friendly, no need to "invent the wheel")
  /// 
  /// </remarks>
  public sealed partial class Brushes
  {
    #region Palettes

    #region SwatchCyanVivid900
    /// <summary>
    /// SwatchCyanVivid900
    /// HEX: #05606E
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid900
    {
      get
      {
        if (_SwatchCyanVivid900 == null) { _SwatchCyanVivid900 = CreateBrush("#05606E"); }

        return _SwatchCyanVivid900;
      }

      set
      {
        _SwatchCyanVivid900 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid800
    /// <summary>
    /// SwatchCyanVivid800
    /// HEX: #07818F
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid800
    {
      get
      {
        if (_SwatchCyanVivid800 == null) { _SwatchCyanVivid800 = CreateBrush("#07818F"); }

        return _SwatchCyanVivid800;
      }

      set
      {
        _SwatchCyanVivid800 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid700
    /// <summary>
    /// SwatchCyanVivid700
    /// HEX: #099AA4
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid700
    {
      get
      {
        if (_SwatchCyanVivid700 == null) { _SwatchCyanVivid700 = CreateBrush("#099AA4"); }

        return _SwatchCyanVivid700;
      }

      set
      {
        _SwatchCyanVivid700 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid600
    /// <summary>
    /// SwatchCyanVivid600
    /// HEX: #0FB5BA
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid600
    {
      get
      {
        if (_SwatchCyanVivid600 == null) { _SwatchCyanVivid600 = CreateBrush("#0FB5BA"); }

        return _SwatchCyanVivid600;
      }

      set
      {
        _SwatchCyanVivid600 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid500
    /// <summary>
    /// SwatchCyanVivid500
    /// HEX: #1CD4D4
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid500
    {
      get
      {
        if (_SwatchCyanVivid500 == null) { _SwatchCyanVivid500 = CreateBrush("#1CD4D4"); }

        return _SwatchCyanVivid500;
      }

      set
      {
        _SwatchCyanVivid500 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid400
    /// <summary>
    /// SwatchCyanVivid400
    /// HEX: #3AE7E1
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid400
    {
      get
      {
        if (_SwatchCyanVivid400 == null) { _SwatchCyanVivid400 = CreateBrush("#3AE7E1"); }

        return _SwatchCyanVivid400;
      }

      set
      {
        _SwatchCyanVivid400 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid300
    /// <summary>
    /// SwatchCyanVivid300
    /// HEX: #62F4EB
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid300
    {
      get
      {
        if (_SwatchCyanVivid300 == null) { _SwatchCyanVivid300 = CreateBrush("#62F4EB"); }

        return _SwatchCyanVivid300;
      }

      set
      {
        _SwatchCyanVivid300 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid200
    /// <summary>
    /// SwatchCyanVivid200
    /// HEX: #92FDF2
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid200
    {
      get
      {
        if (_SwatchCyanVivid200 == null) { _SwatchCyanVivid200 = CreateBrush("#92FDF2"); }

        return _SwatchCyanVivid200;
      }

      set
      {
        _SwatchCyanVivid200 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid100
    /// <summary>
    /// SwatchCyanVivid100
    /// HEX: #C1FEF6
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid100
    {
      get
      {
        if (_SwatchCyanVivid100 == null) { _SwatchCyanVivid100 = CreateBrush("#C1FEF6"); }

        return _SwatchCyanVivid100;
      }

      set
      {
        _SwatchCyanVivid100 = value;
      }
    }
    #endregion

    #region SwatchCyanVivid000
    /// <summary>
    /// SwatchCyanVivid000
    /// HEX: #E1FCF8
    /// </summary>
    public static System.Windows.Media.Brush SwatchCyanVivid000
    {
      get
      {
        if (_SwatchCyanVivid000 == null) { _SwatchCyanVivid000 = CreateBrush("#E1FCF8"); }

        return _SwatchCyanVivid000;
      }

      set
      {
        _SwatchCyanVivid000 = value;
      }
    }
    #endregion

    #region SwatchLightBlue900
    /// <summary>
    /// SwatchLightBlue900
    /// HEX: #0B4F71
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue900
    {
      get
      {
        if (_SwatchLightBlue900 == null) { _SwatchLightBlue900 = CreateBrush("#0B4F71"); }

        return _SwatchLightBlue900;
      }

      set
      {
        _SwatchLightBlue900 = value;
      }
    }
    #endregion

    #region SwatchLightBlue800
    /// <summary>
    /// SwatchLightBlue800
    /// HEX: #166086
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue800
    {
      get
      {
        if (_SwatchLightBlue800 == null) { _SwatchLightBlue800 = CreateBrush("#166086"); }

        return _SwatchLightBlue800;
      }

      set
      {
        _SwatchLightBlue800 = value;
      }
    }
    #endregion

    #region SwatchLightBlue700
    /// <summary>
    /// SwatchLightBlue700
    /// HEX: #1D6F98
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue700
    {
      get
      {
        if (_SwatchLightBlue700 == null) { _SwatchLightBlue700 = CreateBrush("#1D6F98"); }

        return _SwatchLightBlue700;
      }

      set
      {
        _SwatchLightBlue700 = value;
      }
    }
    #endregion

    #region SwatchLightBlue600
    /// <summary>
    /// SwatchLightBlue600
    /// HEX: #2D83AE
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue600
    {
      get
      {
        if (_SwatchLightBlue600 == null) { _SwatchLightBlue600 = CreateBrush("#2D83AE"); }

        return _SwatchLightBlue600;
      }

      set
      {
        _SwatchLightBlue600 = value;
      }
    }
    #endregion

    #region SwatchLightBlue500
    /// <summary>
    /// SwatchLightBlue500
    /// HEX: #3994C1
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue500
    {
      get
      {
        if (_SwatchLightBlue500 == null) { _SwatchLightBlue500 = CreateBrush("#3994C1"); }

        return _SwatchLightBlue500;
      }

      set
      {
        _SwatchLightBlue500 = value;
      }
    }
    #endregion

    #region SwatchLightBlue400
    /// <summary>
    /// SwatchLightBlue400
    /// HEX: #55AAD4
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue400
    {
      get
      {
        if (_SwatchLightBlue400 == null) { _SwatchLightBlue400 = CreateBrush("#55AAD4"); }

        return _SwatchLightBlue400;
      }

      set
      {
        _SwatchLightBlue400 = value;
      }
    }
    #endregion

    #region SwatchLightBlue300
    /// <summary>
    /// SwatchLightBlue300
    /// HEX: #7CC1E4
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue300
    {
      get
      {
        if (_SwatchLightBlue300 == null) { _SwatchLightBlue300 = CreateBrush("#7CC1E4"); }

        return _SwatchLightBlue300;
      }

      set
      {
        _SwatchLightBlue300 = value;
      }
    }
    #endregion

    #region SwatchLightBlue200
    /// <summary>
    /// SwatchLightBlue200
    /// HEX: #A7D8F0
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue200
    {
      get
      {
        if (_SwatchLightBlue200 == null) { _SwatchLightBlue200 = CreateBrush("#A7D8F0"); }

        return _SwatchLightBlue200;
      }

      set
      {
        _SwatchLightBlue200 = value;
      }
    }
    #endregion

    #region SwatchLightBlue100
    /// <summary>
    /// SwatchLightBlue100
    /// HEX: #D1EEFC
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue100
    {
      get
      {
        if (_SwatchLightBlue100 == null) { _SwatchLightBlue100 = CreateBrush("#D1EEFC"); }

        return _SwatchLightBlue100;
      }

      set
      {
        _SwatchLightBlue100 = value;
      }
    }
    #endregion

    #region SwatchLightBlue000
    /// <summary>
    /// SwatchLightBlue000
    /// HEX: #EBF8FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlue000
    {
      get
      {
        if (_SwatchLightBlue000 == null) { _SwatchLightBlue000 = CreateBrush("#EBF8FF"); }

        return _SwatchLightBlue000;
      }

      set
      {
        _SwatchLightBlue000 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid900
    /// <summary>
    /// SwatchLightBlueVivid900
    /// HEX: #035388
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid900
    {
      get
      {
        if (_SwatchLightBlueVivid900 == null) { _SwatchLightBlueVivid900 = CreateBrush("#035388"); }

        return _SwatchLightBlueVivid900;
      }

      set
      {
        _SwatchLightBlueVivid900 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid800
    /// <summary>
    /// SwatchLightBlueVivid800
    /// HEX: #0B69A3
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid800
    {
      get
      {
        if (_SwatchLightBlueVivid800 == null) { _SwatchLightBlueVivid800 = CreateBrush("#0B69A3"); }

        return _SwatchLightBlueVivid800;
      }

      set
      {
        _SwatchLightBlueVivid800 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid700
    /// <summary>
    /// SwatchLightBlueVivid700
    /// HEX: #127FBF
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid700
    {
      get
      {
        if (_SwatchLightBlueVivid700 == null) { _SwatchLightBlueVivid700 = CreateBrush("#127FBF"); }

        return _SwatchLightBlueVivid700;
      }

      set
      {
        _SwatchLightBlueVivid700 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid600
    /// <summary>
    /// SwatchLightBlueVivid600
    /// HEX: #1992D4
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid600
    {
      get
      {
        if (_SwatchLightBlueVivid600 == null) { _SwatchLightBlueVivid600 = CreateBrush("#1992D4"); }

        return _SwatchLightBlueVivid600;
      }

      set
      {
        _SwatchLightBlueVivid600 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid500
    /// <summary>
    /// SwatchLightBlueVivid500
    /// HEX: #2BB0ED
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid500
    {
      get
      {
        if (_SwatchLightBlueVivid500 == null) { _SwatchLightBlueVivid500 = CreateBrush("#2BB0ED"); }

        return _SwatchLightBlueVivid500;
      }

      set
      {
        _SwatchLightBlueVivid500 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid400
    /// <summary>
    /// SwatchLightBlueVivid400
    /// HEX: #40C3F7
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid400
    {
      get
      {
        if (_SwatchLightBlueVivid400 == null) { _SwatchLightBlueVivid400 = CreateBrush("#40C3F7"); }

        return _SwatchLightBlueVivid400;
      }

      set
      {
        _SwatchLightBlueVivid400 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid300
    /// <summary>
    /// SwatchLightBlueVivid300
    /// HEX: #5ED0FA
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid300
    {
      get
      {
        if (_SwatchLightBlueVivid300 == null) { _SwatchLightBlueVivid300 = CreateBrush("#5ED0FA"); }

        return _SwatchLightBlueVivid300;
      }

      set
      {
        _SwatchLightBlueVivid300 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid200
    /// <summary>
    /// SwatchLightBlueVivid200
    /// HEX: #81DEFD
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid200
    {
      get
      {
        if (_SwatchLightBlueVivid200 == null) { _SwatchLightBlueVivid200 = CreateBrush("#81DEFD"); }

        return _SwatchLightBlueVivid200;
      }

      set
      {
        _SwatchLightBlueVivid200 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid100
    /// <summary>
    /// SwatchLightBlueVivid100
    /// HEX: #B3ECFF
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid100
    {
      get
      {
        if (_SwatchLightBlueVivid100 == null) { _SwatchLightBlueVivid100 = CreateBrush("#B3ECFF"); }

        return _SwatchLightBlueVivid100;
      }

      set
      {
        _SwatchLightBlueVivid100 = value;
      }
    }
    #endregion

    #region SwatchLightBlueVivid000
    /// <summary>
    /// SwatchLightBlueVivid000
    /// HEX: #E3F8FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchLightBlueVivid000
    {
      get
      {
        if (_SwatchLightBlueVivid000 == null) { _SwatchLightBlueVivid000 = CreateBrush("#E3F8FF"); }

        return _SwatchLightBlueVivid000;
      }

      set
      {
        _SwatchLightBlueVivid000 = value;
      }
    }
    #endregion

    #region SwatchBlue900
    /// <summary>
    /// SwatchBlue900
    /// HEX: #003E6B
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue900
    {
      get
      {
        if (_SwatchBlue900 == null) { _SwatchBlue900 = CreateBrush("#003E6B"); }

        return _SwatchBlue900;
      }

      set
      {
        _SwatchBlue900 = value;
      }
    }
    #endregion

    #region SwatchBlue800
    /// <summary>
    /// SwatchBlue800
    /// HEX: #0A558C
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue800
    {
      get
      {
        if (_SwatchBlue800 == null) { _SwatchBlue800 = CreateBrush("#0A558C"); }

        return _SwatchBlue800;
      }

      set
      {
        _SwatchBlue800 = value;
      }
    }
    #endregion

    #region SwatchBlue700
    /// <summary>
    /// SwatchBlue700
    /// HEX: #0F609B
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue700
    {
      get
      {
        if (_SwatchBlue700 == null) { _SwatchBlue700 = CreateBrush("#0F609B"); }

        return _SwatchBlue700;
      }

      set
      {
        _SwatchBlue700 = value;
      }
    }
    #endregion

    #region SwatchBlue600
    /// <summary>
    /// SwatchBlue600
    /// HEX: #186FAF
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue600
    {
      get
      {
        if (_SwatchBlue600 == null) { _SwatchBlue600 = CreateBrush("#186FAF"); }

        return _SwatchBlue600;
      }

      set
      {
        _SwatchBlue600 = value;
      }
    }
    #endregion

    #region SwatchBlue500
    /// <summary>
    /// SwatchBlue500
    /// HEX: #2680C2
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue500
    {
      get
      {
        if (_SwatchBlue500 == null) { _SwatchBlue500 = CreateBrush("#2680C2"); }

        return _SwatchBlue500;
      }

      set
      {
        _SwatchBlue500 = value;
      }
    }
    #endregion

    #region SwatchBlue400
    /// <summary>
    /// SwatchBlue400
    /// HEX: #4098D7
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue400
    {
      get
      {
        if (_SwatchBlue400 == null) { _SwatchBlue400 = CreateBrush("#4098D7"); }

        return _SwatchBlue400;
      }

      set
      {
        _SwatchBlue400 = value;
      }
    }
    #endregion

    #region SwatchBlue300
    /// <summary>
    /// SwatchBlue300
    /// HEX: #62B0E8
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue300
    {
      get
      {
        if (_SwatchBlue300 == null) { _SwatchBlue300 = CreateBrush("#62B0E8"); }

        return _SwatchBlue300;
      }

      set
      {
        _SwatchBlue300 = value;
      }
    }
    #endregion

    #region SwatchBlue200
    /// <summary>
    /// SwatchBlue200
    /// HEX: #84C5F4
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue200
    {
      get
      {
        if (_SwatchBlue200 == null) { _SwatchBlue200 = CreateBrush("#84C5F4"); }

        return _SwatchBlue200;
      }

      set
      {
        _SwatchBlue200 = value;
      }
    }
    #endregion

    #region SwatchBlue100
    /// <summary>
    /// SwatchBlue100
    /// HEX: #B6E0FE
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue100
    {
      get
      {
        if (_SwatchBlue100 == null) { _SwatchBlue100 = CreateBrush("#B6E0FE"); }

        return _SwatchBlue100;
      }

      set
      {
        _SwatchBlue100 = value;
      }
    }
    #endregion

    #region SwatchBlue000
    /// <summary>
    /// SwatchBlue000
    /// HEX: #DCEEFB
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlue000
    {
      get
      {
        if (_SwatchBlue000 == null) { _SwatchBlue000 = CreateBrush("#DCEEFB"); }

        return _SwatchBlue000;
      }

      set
      {
        _SwatchBlue000 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid900
    /// <summary>
    /// SwatchBlueVivid900
    /// HEX: #002159
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid900
    {
      get
      {
        if (_SwatchBlueVivid900 == null) { _SwatchBlueVivid900 = CreateBrush("#002159"); }

        return _SwatchBlueVivid900;
      }

      set
      {
        _SwatchBlueVivid900 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid800
    /// <summary>
    /// SwatchBlueVivid800
    /// HEX: #01337D
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid800
    {
      get
      {
        if (_SwatchBlueVivid800 == null) { _SwatchBlueVivid800 = CreateBrush("#01337D"); }

        return _SwatchBlueVivid800;
      }

      set
      {
        _SwatchBlueVivid800 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid700
    /// <summary>
    /// SwatchBlueVivid700
    /// HEX: #03449E
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid700
    {
      get
      {
        if (_SwatchBlueVivid700 == null) { _SwatchBlueVivid700 = CreateBrush("#03449E"); }

        return _SwatchBlueVivid700;
      }

      set
      {
        _SwatchBlueVivid700 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid600
    /// <summary>
    /// SwatchBlueVivid600
    /// HEX: #0552B5
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid600
    {
      get
      {
        if (_SwatchBlueVivid600 == null) { _SwatchBlueVivid600 = CreateBrush("#0552B5"); }

        return _SwatchBlueVivid600;
      }

      set
      {
        _SwatchBlueVivid600 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid500
    /// <summary>
    /// SwatchBlueVivid500
    /// HEX: #0967D2
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid500
    {
      get
      {
        if (_SwatchBlueVivid500 == null) { _SwatchBlueVivid500 = CreateBrush("#0967D2"); }

        return _SwatchBlueVivid500;
      }

      set
      {
        _SwatchBlueVivid500 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid400
    /// <summary>
    /// SwatchBlueVivid400
    /// HEX: #2186EB
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid400
    {
      get
      {
        if (_SwatchBlueVivid400 == null) { _SwatchBlueVivid400 = CreateBrush("#2186EB"); }

        return _SwatchBlueVivid400;
      }

      set
      {
        _SwatchBlueVivid400 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid300
    /// <summary>
    /// SwatchBlueVivid300
    /// HEX: #47A3F3
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid300
    {
      get
      {
        if (_SwatchBlueVivid300 == null) { _SwatchBlueVivid300 = CreateBrush("#47A3F3"); }

        return _SwatchBlueVivid300;
      }

      set
      {
        _SwatchBlueVivid300 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid200
    /// <summary>
    /// SwatchBlueVivid200
    /// HEX: #7CC4FA
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid200
    {
      get
      {
        if (_SwatchBlueVivid200 == null) { _SwatchBlueVivid200 = CreateBrush("#7CC4FA"); }

        return _SwatchBlueVivid200;
      }

      set
      {
        _SwatchBlueVivid200 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid100
    /// <summary>
    /// SwatchBlueVivid100
    /// HEX: #BAE3FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid100
    {
      get
      {
        if (_SwatchBlueVivid100 == null) { _SwatchBlueVivid100 = CreateBrush("#BAE3FF"); }

        return _SwatchBlueVivid100;
      }

      set
      {
        _SwatchBlueVivid100 = value;
      }
    }
    #endregion

    #region SwatchBlueVivid000
    /// <summary>
    /// SwatchBlueVivid000
    /// HEX: #E6F6FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchBlueVivid000
    {
      get
      {
        if (_SwatchBlueVivid000 == null) { _SwatchBlueVivid000 = CreateBrush("#E6F6FF"); }

        return _SwatchBlueVivid000;
      }

      set
      {
        _SwatchBlueVivid000 = value;
      }
    }
    #endregion

    #region SwatchIndigo900
    /// <summary>
    /// SwatchIndigo900
    /// HEX: #19216C
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo900
    {
      get
      {
        if (_SwatchIndigo900 == null) { _SwatchIndigo900 = CreateBrush("#19216C"); }

        return _SwatchIndigo900;
      }

      set
      {
        _SwatchIndigo900 = value;
      }
    }
    #endregion

    #region SwatchIndigo800
    /// <summary>
    /// SwatchIndigo800
    /// HEX: #2D3A8C
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo800
    {
      get
      {
        if (_SwatchIndigo800 == null) { _SwatchIndigo800 = CreateBrush("#2D3A8C"); }

        return _SwatchIndigo800;
      }

      set
      {
        _SwatchIndigo800 = value;
      }
    }
    #endregion

    #region SwatchIndigo700
    /// <summary>
    /// SwatchIndigo700
    /// HEX: #35469C
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo700
    {
      get
      {
        if (_SwatchIndigo700 == null) { _SwatchIndigo700 = CreateBrush("#35469C"); }

        return _SwatchIndigo700;
      }

      set
      {
        _SwatchIndigo700 = value;
      }
    }
    #endregion

    #region SwatchIndigo600
    /// <summary>
    /// SwatchIndigo600
    /// HEX: #4055A8
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo600
    {
      get
      {
        if (_SwatchIndigo600 == null) { _SwatchIndigo600 = CreateBrush("#4055A8"); }

        return _SwatchIndigo600;
      }

      set
      {
        _SwatchIndigo600 = value;
      }
    }
    #endregion

    #region SwatchIndigo500
    /// <summary>
    /// SwatchIndigo500
    /// HEX: #4C63B6
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo500
    {
      get
      {
        if (_SwatchIndigo500 == null) { _SwatchIndigo500 = CreateBrush("#4C63B6"); }

        return _SwatchIndigo500;
      }

      set
      {
        _SwatchIndigo500 = value;
      }
    }
    #endregion

    #region SwatchIndigo400
    /// <summary>
    /// SwatchIndigo400
    /// HEX: #647ACB
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo400
    {
      get
      {
        if (_SwatchIndigo400 == null) { _SwatchIndigo400 = CreateBrush("#647ACB"); }

        return _SwatchIndigo400;
      }

      set
      {
        _SwatchIndigo400 = value;
      }
    }
    #endregion

    #region SwatchIndigo300
    /// <summary>
    /// SwatchIndigo300
    /// HEX: #7B93DB
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo300
    {
      get
      {
        if (_SwatchIndigo300 == null) { _SwatchIndigo300 = CreateBrush("#7B93DB"); }

        return _SwatchIndigo300;
      }

      set
      {
        _SwatchIndigo300 = value;
      }
    }
    #endregion

    #region SwatchIndigo200
    /// <summary>
    /// SwatchIndigo200
    /// HEX: #98AEEB
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo200
    {
      get
      {
        if (_SwatchIndigo200 == null) { _SwatchIndigo200 = CreateBrush("#98AEEB"); }

        return _SwatchIndigo200;
      }

      set
      {
        _SwatchIndigo200 = value;
      }
    }
    #endregion

    #region SwatchIndigo100
    /// <summary>
    /// SwatchIndigo100
    /// HEX: #BED0F7
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo100
    {
      get
      {
        if (_SwatchIndigo100 == null) { _SwatchIndigo100 = CreateBrush("#BED0F7"); }

        return _SwatchIndigo100;
      }

      set
      {
        _SwatchIndigo100 = value;
      }
    }
    #endregion

    #region SwatchIndigo000
    /// <summary>
    /// SwatchIndigo000
    /// HEX: #E0E8F9
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigo000
    {
      get
      {
        if (_SwatchIndigo000 == null) { _SwatchIndigo000 = CreateBrush("#E0E8F9"); }

        return _SwatchIndigo000;
      }

      set
      {
        _SwatchIndigo000 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid900
    /// <summary>
    /// SwatchIndigoVivid900
    /// HEX: #061178
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid900
    {
      get
      {
        if (_SwatchIndigoVivid900 == null) { _SwatchIndigoVivid900 = CreateBrush("#061178"); }

        return _SwatchIndigoVivid900;
      }

      set
      {
        _SwatchIndigoVivid900 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid800
    /// <summary>
    /// SwatchIndigoVivid800
    /// HEX: #0B1D96
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid800
    {
      get
      {
        if (_SwatchIndigoVivid800 == null) { _SwatchIndigoVivid800 = CreateBrush("#0B1D96"); }

        return _SwatchIndigoVivid800;
      }

      set
      {
        _SwatchIndigoVivid800 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid700
    /// <summary>
    /// SwatchIndigoVivid700
    /// HEX: #132DAD
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid700
    {
      get
      {
        if (_SwatchIndigoVivid700 == null) { _SwatchIndigoVivid700 = CreateBrush("#132DAD"); }

        return _SwatchIndigoVivid700;
      }

      set
      {
        _SwatchIndigoVivid700 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid600
    /// <summary>
    /// SwatchIndigoVivid600
    /// HEX: #1D3DBF
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid600
    {
      get
      {
        if (_SwatchIndigoVivid600 == null) { _SwatchIndigoVivid600 = CreateBrush("#1D3DBF"); }

        return _SwatchIndigoVivid600;
      }

      set
      {
        _SwatchIndigoVivid600 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid500
    /// <summary>
    /// SwatchIndigoVivid500
    /// HEX: #2251CC
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid500
    {
      get
      {
        if (_SwatchIndigoVivid500 == null) { _SwatchIndigoVivid500 = CreateBrush("#2251CC"); }

        return _SwatchIndigoVivid500;
      }

      set
      {
        _SwatchIndigoVivid500 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid400
    /// <summary>
    /// SwatchIndigoVivid400
    /// HEX: #3A66DB
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid400
    {
      get
      {
        if (_SwatchIndigoVivid400 == null) { _SwatchIndigoVivid400 = CreateBrush("#3A66DB"); }

        return _SwatchIndigoVivid400;
      }

      set
      {
        _SwatchIndigoVivid400 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid300
    /// <summary>
    /// SwatchIndigoVivid300
    /// HEX: #5E8AEE
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid300
    {
      get
      {
        if (_SwatchIndigoVivid300 == null) { _SwatchIndigoVivid300 = CreateBrush("#5E8AEE"); }

        return _SwatchIndigoVivid300;
      }

      set
      {
        _SwatchIndigoVivid300 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid200
    /// <summary>
    /// SwatchIndigoVivid200
    /// HEX: #88B1FC
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid200
    {
      get
      {
        if (_SwatchIndigoVivid200 == null) { _SwatchIndigoVivid200 = CreateBrush("#88B1FC"); }

        return _SwatchIndigoVivid200;
      }

      set
      {
        _SwatchIndigoVivid200 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid100
    /// <summary>
    /// SwatchIndigoVivid100
    /// HEX: #B0D0FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid100
    {
      get
      {
        if (_SwatchIndigoVivid100 == null) { _SwatchIndigoVivid100 = CreateBrush("#B0D0FF"); }

        return _SwatchIndigoVivid100;
      }

      set
      {
        _SwatchIndigoVivid100 = value;
      }
    }
    #endregion

    #region SwatchIndigoVivid000
    /// <summary>
    /// SwatchIndigoVivid000
    /// HEX: #D9E8FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchIndigoVivid000
    {
      get
      {
        if (_SwatchIndigoVivid000 == null) { _SwatchIndigoVivid000 = CreateBrush("#D9E8FF"); }

        return _SwatchIndigoVivid000;
      }

      set
      {
        _SwatchIndigoVivid000 = value;
      }
    }
    #endregion

    #region SwatchPurple900
    /// <summary>
    /// SwatchPurple900
    /// HEX: #240754
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple900
    {
      get
      {
        if (_SwatchPurple900 == null) { _SwatchPurple900 = CreateBrush("#240754"); }

        return _SwatchPurple900;
      }

      set
      {
        _SwatchPurple900 = value;
      }
    }
    #endregion

    #region SwatchPurple800
    /// <summary>
    /// SwatchPurple800
    /// HEX: #34126F
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple800
    {
      get
      {
        if (_SwatchPurple800 == null) { _SwatchPurple800 = CreateBrush("#34126F"); }

        return _SwatchPurple800;
      }

      set
      {
        _SwatchPurple800 = value;
      }
    }
    #endregion

    #region SwatchPurple700
    /// <summary>
    /// SwatchPurple700
    /// HEX: #421987
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple700
    {
      get
      {
        if (_SwatchPurple700 == null) { _SwatchPurple700 = CreateBrush("#421987"); }

        return _SwatchPurple700;
      }

      set
      {
        _SwatchPurple700 = value;
      }
    }
    #endregion

    #region SwatchPurple600
    /// <summary>
    /// SwatchPurple600
    /// HEX: #51279B
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple600
    {
      get
      {
        if (_SwatchPurple600 == null) { _SwatchPurple600 = CreateBrush("#51279B"); }

        return _SwatchPurple600;
      }

      set
      {
        _SwatchPurple600 = value;
      }
    }
    #endregion

    #region SwatchPurple500
    /// <summary>
    /// SwatchPurple500
    /// HEX: #653CAD
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple500
    {
      get
      {
        if (_SwatchPurple500 == null) { _SwatchPurple500 = CreateBrush("#653CAD"); }

        return _SwatchPurple500;
      }

      set
      {
        _SwatchPurple500 = value;
      }
    }
    #endregion

    #region SwatchPurple400
    /// <summary>
    /// SwatchPurple400
    /// HEX: #724BB7
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple400
    {
      get
      {
        if (_SwatchPurple400 == null) { _SwatchPurple400 = CreateBrush("#724BB7"); }

        return _SwatchPurple400;
      }

      set
      {
        _SwatchPurple400 = value;
      }
    }
    #endregion

    #region SwatchPurple300
    /// <summary>
    /// SwatchPurple300
    /// HEX: #8662C7
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple300
    {
      get
      {
        if (_SwatchPurple300 == null) { _SwatchPurple300 = CreateBrush("#8662C7"); }

        return _SwatchPurple300;
      }

      set
      {
        _SwatchPurple300 = value;
      }
    }
    #endregion

    #region SwatchPurple200
    /// <summary>
    /// SwatchPurple200
    /// HEX: #A081D9
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple200
    {
      get
      {
        if (_SwatchPurple200 == null) { _SwatchPurple200 = CreateBrush("#A081D9"); }

        return _SwatchPurple200;
      }

      set
      {
        _SwatchPurple200 = value;
      }
    }
    #endregion

    #region SwatchPurple100
    /// <summary>
    /// SwatchPurple100
    /// HEX: #CFBCF2
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple100
    {
      get
      {
        if (_SwatchPurple100 == null) { _SwatchPurple100 = CreateBrush("#CFBCF2"); }

        return _SwatchPurple100;
      }

      set
      {
        _SwatchPurple100 = value;
      }
    }
    #endregion

    #region SwatchPurple000
    /// <summary>
    /// SwatchPurple000
    /// HEX: #EAE2F8
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurple000
    {
      get
      {
        if (_SwatchPurple000 == null) { _SwatchPurple000 = CreateBrush("#EAE2F8"); }

        return _SwatchPurple000;
      }

      set
      {
        _SwatchPurple000 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid900
    /// <summary>
    /// SwatchPurpleVivid900
    /// HEX: #44056E
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid900
    {
      get
      {
        if (_SwatchPurpleVivid900 == null) { _SwatchPurpleVivid900 = CreateBrush("#44056E"); }

        return _SwatchPurpleVivid900;
      }

      set
      {
        _SwatchPurpleVivid900 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid800
    /// <summary>
    /// SwatchPurpleVivid800
    /// HEX: #580A94
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid800
    {
      get
      {
        if (_SwatchPurpleVivid800 == null) { _SwatchPurpleVivid800 = CreateBrush("#580A94"); }

        return _SwatchPurpleVivid800;
      }

      set
      {
        _SwatchPurpleVivid800 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid700
    /// <summary>
    /// SwatchPurpleVivid700
    /// HEX: #690CB0
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid700
    {
      get
      {
        if (_SwatchPurpleVivid700 == null) { _SwatchPurpleVivid700 = CreateBrush("#690CB0"); }

        return _SwatchPurpleVivid700;
      }

      set
      {
        _SwatchPurpleVivid700 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid600
    /// <summary>
    /// SwatchPurpleVivid600
    /// HEX: #7A0ECC
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid600
    {
      get
      {
        if (_SwatchPurpleVivid600 == null) { _SwatchPurpleVivid600 = CreateBrush("#7A0ECC"); }

        return _SwatchPurpleVivid600;
      }

      set
      {
        _SwatchPurpleVivid600 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid500
    /// <summary>
    /// SwatchPurpleVivid500
    /// HEX: #8719E0
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid500
    {
      get
      {
        if (_SwatchPurpleVivid500 == null) { _SwatchPurpleVivid500 = CreateBrush("#8719E0"); }

        return _SwatchPurpleVivid500;
      }

      set
      {
        _SwatchPurpleVivid500 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid400
    /// <summary>
    /// SwatchPurpleVivid400
    /// HEX: #9446ED
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid400
    {
      get
      {
        if (_SwatchPurpleVivid400 == null) { _SwatchPurpleVivid400 = CreateBrush("#9446ED"); }

        return _SwatchPurpleVivid400;
      }

      set
      {
        _SwatchPurpleVivid400 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid300
    /// <summary>
    /// SwatchPurpleVivid300
    /// HEX: #A368FC
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid300
    {
      get
      {
        if (_SwatchPurpleVivid300 == null) { _SwatchPurpleVivid300 = CreateBrush("#A368FC"); }

        return _SwatchPurpleVivid300;
      }

      set
      {
        _SwatchPurpleVivid300 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid200
    /// <summary>
    /// SwatchPurpleVivid200
    /// HEX: #B990FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid200
    {
      get
      {
        if (_SwatchPurpleVivid200 == null) { _SwatchPurpleVivid200 = CreateBrush("#B990FF"); }

        return _SwatchPurpleVivid200;
      }

      set
      {
        _SwatchPurpleVivid200 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid100
    /// <summary>
    /// SwatchPurpleVivid100
    /// HEX: #DAC4FF
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid100
    {
      get
      {
        if (_SwatchPurpleVivid100 == null) { _SwatchPurpleVivid100 = CreateBrush("#DAC4FF"); }

        return _SwatchPurpleVivid100;
      }

      set
      {
        _SwatchPurpleVivid100 = value;
      }
    }
    #endregion

    #region SwatchPurpleVivid000
    /// <summary>
    /// SwatchPurpleVivid000
    /// HEX: #F2EBFE
    /// </summary>
    public static System.Windows.Media.Brush SwatchPurpleVivid000
    {
      get
      {
        if (_SwatchPurpleVivid000 == null) { _SwatchPurpleVivid000 = CreateBrush("#F2EBFE"); }

        return _SwatchPurpleVivid000;
      }

      set
      {
        _SwatchPurpleVivid000 = value;
      }
    }
    #endregion

    #region SwatchMagenta900
    /// <summary>
    /// SwatchMagenta900
    /// HEX: #4E0754
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta900
    {
      get
      {
        if (_SwatchMagenta900 == null) { _SwatchMagenta900 = CreateBrush("#4E0754"); }

        return _SwatchMagenta900;
      }

      set
      {
        _SwatchMagenta900 = value;
      }
    }
    #endregion

    #region SwatchMagenta800
    /// <summary>
    /// SwatchMagenta800
    /// HEX: #671270
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta800
    {
      get
      {
        if (_SwatchMagenta800 == null) { _SwatchMagenta800 = CreateBrush("#671270"); }

        return _SwatchMagenta800;
      }

      set
      {
        _SwatchMagenta800 = value;
      }
    }
    #endregion

    #region SwatchMagenta700
    /// <summary>
    /// SwatchMagenta700
    /// HEX: #7C1A87
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta700
    {
      get
      {
        if (_SwatchMagenta700 == null) { _SwatchMagenta700 = CreateBrush("#7C1A87"); }

        return _SwatchMagenta700;
      }

      set
      {
        _SwatchMagenta700 = value;
      }
    }
    #endregion

    #region SwatchMagenta600
    /// <summary>
    /// SwatchMagenta600
    /// HEX: #90279C
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta600
    {
      get
      {
        if (_SwatchMagenta600 == null) { _SwatchMagenta600 = CreateBrush("#90279C"); }

        return _SwatchMagenta600;
      }

      set
      {
        _SwatchMagenta600 = value;
      }
    }
    #endregion

    #region SwatchMagenta500
    /// <summary>
    /// SwatchMagenta500
    /// HEX: #A23DAD
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta500
    {
      get
      {
        if (_SwatchMagenta500 == null) { _SwatchMagenta500 = CreateBrush("#A23DAD"); }

        return _SwatchMagenta500;
      }

      set
      {
        _SwatchMagenta500 = value;
      }
    }
    #endregion

    #region SwatchMagenta400
    /// <summary>
    /// SwatchMagenta400
    /// HEX: #AD4BB8
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta400
    {
      get
      {
        if (_SwatchMagenta400 == null) { _SwatchMagenta400 = CreateBrush("#AD4BB8"); }

        return _SwatchMagenta400;
      }

      set
      {
        _SwatchMagenta400 = value;
      }
    }
    #endregion

    #region SwatchMagenta300
    /// <summary>
    /// SwatchMagenta300
    /// HEX: #BB61C7
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta300
    {
      get
      {
        if (_SwatchMagenta300 == null) { _SwatchMagenta300 = CreateBrush("#BB61C7"); }

        return _SwatchMagenta300;
      }

      set
      {
        _SwatchMagenta300 = value;
      }
    }
    #endregion

    #region SwatchMagenta200
    /// <summary>
    /// SwatchMagenta200
    /// HEX: #CE80D9
    /// </summary>
    public static System.Windows.Media.Brush SwatchMagenta200
    {
      get
      {
        if (_SwatchMagenta200 == null) { _SwatchMagenta200 = CreateBrush("#CE80D9"); }

        return _SwatchMagenta200;
      }

      set
      {
        _SwatchMagenta200 = value;
      }
    }
    #endregion
    #endregion
  }
}
