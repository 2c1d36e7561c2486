/*
 * Date picker abstraction: a DateTime Value with its change event, plus a Windows Forms
 * DateTimePickerFormat that controls how the value is displayed.
 */
namespace MinoLix.Controls.FlexForm.Controls {
    using System;
    using NDTPicker = System.Windows.Forms.DateTimePicker;
    using NDTPickerConsts = System.Windows.Forms.DateTimePickerFormat;
    
    
    public interface IDateTimePicker : IControl {
        
        event EventHandler ValueChanged;
        
        DateTime Value {
            get;
            set;
        }
        
        NDTPickerConsts Format {
            get;
            set;
        }
    }
}
