using System.Windows.Forms;
using MinoLix.Controls.FlexForm.Controls;

namespace DateControls
{
    /// <summary>
    /// Date field control of the flexible form.
    /// </summary>
    internal class DatePicker : DateTimePicker, IDateTimePicker
    {
    }
}
