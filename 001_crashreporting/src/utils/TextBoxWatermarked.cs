// The text box of the report prompt's comment and e-mail fields.
using System.Windows.Controls;

namespace crashreporting.utils
{
  public class TextBoxWatermarked : TextBox
  {
  }
}
