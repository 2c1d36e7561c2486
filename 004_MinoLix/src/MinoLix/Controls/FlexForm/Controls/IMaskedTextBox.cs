namespace MinoLix.Controls.FlexForm.Controls {
    using System.Windows.Forms;
    using NMask = System.Windows.Forms;
    using NControl = System.Windows.Forms.Control;
    
    
    /// <summary>
    /// Adds an input Mask string to the common IControl members, so a text box can restrict what is
    /// typed.
    /// </summary>
    public interface IMaskedTextBox : IControl {
        
        string Mask {
            get;
            set;
        }
    }
}
