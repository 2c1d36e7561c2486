using MinoLix.SecureMe.Entities;

namespace CustomFields
{
    /// <summary>
    /// A custom user field added by the host: its name, default value and type.
    /// </summary>
    internal class CustomField
    {
        public CustomField(string name, string value, FieldType fieldType)
        {
            Name = name;
            Value = value;
            FieldType = fieldType;
        }

        public string Name { get; private set; }
        public string Value { get; private set; }
        public FieldType FieldType { get; private set; }
    }
}
