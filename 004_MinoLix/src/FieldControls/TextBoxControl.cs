using System.Windows.Forms;
using MinoLix.Controls.FlexForm.Controls;

namespace TextControls
{
    /// <summary>
    /// Text field control of the flexible form.
    /// </summary>
    internal class TextBoxControl : TextBox, IControl
    {
    }
}
