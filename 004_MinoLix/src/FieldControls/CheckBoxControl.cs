using System.Windows.Forms;
using MinoLix.Controls.FlexForm.Controls;

namespace CheckControls
{
    /// <summary>
    /// Yes/no field control of the flexible form.
    /// </summary>
    internal class CheckBoxControl : CheckBox, ICheckBox
    {
    }
}
