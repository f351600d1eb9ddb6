/*
 * Base window for dialogs: fixed size that shrinks to fit its content, a system control
 * background, and no taskbar entry. It opens centred on its owner, or on the screen when there is
 * no owner.
 */
using System.Windows;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  public class Dialog : Window
  {
    [PublicAPI]
    public const int DEFAULT_MARGIN = 7;

    /// <summary>
    /// Gives subclasses an ownerless, untitled dialog, which therefore opens centred on the screen.
    /// </summary>
    protected Dialog() : this(null, "")
    {
    }

    [PublicAPI]
    public Dialog(Window owner, string title = "")
    {
      Owner = owner;
      Title = title;
      Background = SystemColors.ControlBrush;
      MinWidth = 250;
      MinHeight = 100;
      MaxWidth = SystemParameters.PrimaryScreenHeight - 100;
      MaxHeight = SystemParameters.PrimaryScreenHeight - 100;
      
      ShowInTaskbar = false;
      ResizeMode = ResizeMode.NoResize;
      WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
      SizeToContent = SizeToContent.WidthAndHeight;
    }
  }

}
