/*
 * Holds one permission as four settable properties; the two-argument constructor chains to the
 * four-argument one.
 */
using MinoLix.SecureMe.Entities;

namespace Authorization
{
    /// <summary>
    /// One permission: Id, Name, Description and Category.
    /// </summary>
    internal class AuthorizationRecord : IAuthorization
    {
        /// <summary>
        /// When only a name and id are given, Description and Category become empty strings, not
        /// null.
        /// </summary>
        public AuthorizationRecord(string name, int id) : this(name, id, string.Empty, string.Empty)
        {
        }

        public AuthorizationRecord(string name, int id, string description, string category)
        {
            Name = name;
            Id = id;
            Description = description;
            Category = category;
        }

        public int Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
    }
}
