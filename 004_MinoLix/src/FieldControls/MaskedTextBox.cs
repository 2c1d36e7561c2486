using MinoLix.Controls.FlexForm.Controls;

namespace MaskedControls
{
    /// <summary>
    /// Masked field control (numbers, money) of the flexible form.
    /// </summary>
    internal class MaskedTextBox : System.Windows.Forms.MaskedTextBox, IMaskedTextBox
    {
    }
}
