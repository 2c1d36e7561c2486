/*
 * Exposes a set of records as an IList, which supports adding, removing and indexing by position.
 */
namespace MinoLix.Controls.FlexForm.Data.Storage {
    using System.Collections.Generic;
    
    
    public interface IRecordCollection {
        
        IList<IRecord> Records {
            get;
        }
    }
}
