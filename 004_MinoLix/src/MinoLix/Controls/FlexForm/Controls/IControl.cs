/*
 * Common surface shared by every FlexForm control abstraction: pixel position and size, anchoring,
 * visibility, text with a change event, focus, and a free Tag object. It extends IComponent, so
 * implementations take part in component siting and disposal.
 */
namespace MinoLix.Controls.FlexForm.Controls {
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using NMask = System.Windows.Forms;
    using NControl = System.Windows.Forms.Control;
    
    
    public interface IControl : IComponent {
        
        event EventHandler TextChanged;
        
        AnchorStyles Anchor {
            get;
            set;
        }
        
        int Height {
            get;
            set;
        }
        
        int Width {
            get;
            set;
        }
        
        int Left {
            get;
            set;
        }
        
        int Top {
            get;
            set;
        }
        
        bool Visible {
            get;
            set;
        }
        
        /// <summary>
        /// Returns a bool, so callers can tell whether the focus request succeeded.
        /// </summary>
        bool Focus();
        
        string Text {
            get;
            set;
        }
        
        object Tag {
            get;
            set;
        }
    }
}
