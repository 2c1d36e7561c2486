/*
 * Builds the input control for a form field from its FieldDataType and later loads a stored value
 * into it. CreateControl picks the control class and, for Number and Money, a mask taken from an
 * encoded string. SetControlValue writes text for Text, Money and Number, and goes through the
 * IDateTimePicker or ICheckBox interface for Date and Bool. It switches on field.DataType rather
 * than on the control's class, so the control passed in has to match that data type.
 */
using System;
using System.Windows.Forms;

using MinoLix.Controls.FlexForm.Controls;
using MinoLix.Controls.FlexForm.Data;
using MinoLix.Controls.FlexForm.Data.Definition;

using MaskedControls;
using TextControls;
using DateControls;
using CheckControls;
using MaskedTextBox = MaskedControls.MaskedTextBox;
using Utilities;

namespace FieldControls
{
    internal class FieldControlFactory
    {
        /// <summary>
        /// Returns a new, unparented control on each call; a FieldDataType with no case yields
        /// null, which callers must check before use.
        /// </summary>
        static public MinoLix.Controls.FlexForm.Controls.IControl CreateControl(FieldDataType type)
        {
            switch (type)
            {
                case FieldDataType.Text:
                    return new TextBoxControl();

                case FieldDataType.Number:
                    {
                        MaskedTextBox c = new MaskedTextBox();
                        c.Mask = TextHelpers.DecodeBase64Unicode("MAAwADAAMAAwADAAMAAwAA==");
                        return c;
                    }
                case FieldDataType.Money:
                    {
                        MaskedTextBox c = new MaskedTextBox();
                        c.Mask = TextHelpers.DecodeBase64Unicode("JAA5ADkAOQAsADkAOQA5AC4AMAAwAA==");
                        return c;
                    }
                case FieldDataType.Date:
                    {
                        DatePicker c = new DatePicker();
                        // Short shows the date in the culture's short date format, without the
                        // time.
                        c.Format = System.Windows.Forms.DateTimePickerFormat.Short;
                        return c;
                    }
                case FieldDataType.Bool:
                    {
                        return new CheckBoxControl();
                    }
                default:
                    return null;
            }
        }

        /// <summary>
        /// Text, Money and Number call obj.ToString(), so a null obj throws NullReferenceException;
        /// data types with no case leave the control unchanged.
        /// </summary>
        static internal void SetControlValue(Control ctrl, object obj, Field field)
        {
            switch (field.DataType)
            {
                case FieldDataType.Text:
                    { ctrl.Text = obj.ToString(); break; }
                case FieldDataType.Money:
                    { ctrl.Text = obj.ToString(); break; }
                case FieldDataType.Number:
                    { ctrl.Text = obj.ToString(); break; }
                case FieldDataType.Date:
                    {
                        // The cast throws InvalidCastException when ctrl does not implement
                        // IDateTimePicker.
                        IDateTimePicker dtp = (IDateTimePicker)ctrl;
                        if (obj is string)
                        {
                            // An empty string keeps the current date; other text goes through
                            // DateTime.Parse with the current culture and throws FormatException
                            // if it is not a date. Values of any other type are ignored.
                            if (obj.ToString().Length > 0)
                                dtp.Value = DateTime.Parse(obj.ToString());
                        }
                        else if (obj is System.DateTime)
                        {
                            dtp.Value = (System.DateTime)obj;
                        }
                        break;
                    }
                case FieldDataType.Bool:
                    {
                        ICheckBox chk = (ICheckBox)ctrl;
                        // TryParse accepts "true" or "false" in any case. Any other text leaves
                        // isChecked false, which unchecks the box.
                        if (obj is string && obj.ToString().Length > 0)
                        {
                            bool isChecked;
                            bool.TryParse(obj.ToString(), out isChecked);
                            chk.Checked = isChecked;
                        }
                        // A bool is applied as is; an empty string or any other type leaves the
                        // box as it was.
                        if (obj is bool)
                        {
                            chk.Checked = (bool)obj;
                        }
                        break;
                    }
            }
        }
    }
}
