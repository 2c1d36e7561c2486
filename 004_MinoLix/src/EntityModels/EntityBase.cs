/*
 * Abstract base giving each entity one read-write Name, stored unchanged.
 */
namespace EntityModels
{
    internal abstract class EntityBase
    {

        private string myname;
        /// <summary>
        /// Null or empty values are accepted as given.
        /// </summary>
        public string Name
        {
            get { return myname; }
            set { myname = value; }
        }
    }
}
