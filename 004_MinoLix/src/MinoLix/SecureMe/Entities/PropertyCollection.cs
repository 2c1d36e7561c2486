namespace MinoLix.SecureMe.Entities
{
    using System.Collections.Generic;

    /// <summary>
    /// Custom field values of a user, by field name.
    /// </summary>
    public class PropertyCollection : Dictionary<string, string>
    {
    }
}
