/*
 * Checkbox abstraction: a settable Checked flag plus an event raised when that flag changes.
 */
namespace MinoLix.Controls.FlexForm.Controls {
    using System;
    
    
    public interface ICheckBox : IControl {
        
        event EventHandler CheckedChanged;
        
        bool Checked {
            get;
            set;
        }
    }
}
