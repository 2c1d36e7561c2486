/*
 * Holds one policy setting as a mutable record: an integer key, a value object with its data type,
 * short and long descriptions, enabled and disabled status texts, and trailing text appended when
 * the setting is displayed. Callers either fill every field through a constructor or use the
 * parameterless constructor and set properties one by one. ToString then turns the value into
 * display text by matching its string form against two decoded constants.
 */
namespace PolicyEntities
{
    using Utilities;
    using MinoLix.SecureMe.Entities;

    internal class PolicyItem : IPolicy
    {
        private string disabledStatusText;
        private string enabledStatusText;
        private string longDescription;
        private string trailingText;
        private string description;
        private PolicyDataType dataType;
        private object value;
        private int key;

        /// <summary>
        /// Leaves every field at its default, so Value stays null until it is set, and ToString
        /// needs a value first.
        /// </summary>
        public PolicyItem()
        {
        }

        /// <summary>
        /// Same as the eight-argument form except that the trailing text is empty, so ToString adds
        /// nothing after the label or the value.
        /// </summary>
        public PolicyItem(int key, string description, string longDescription, object value, PolicyDataType dataType, string EnabledStatusText, string DisabledStatusText)
        {
            this.key = key;
            this.value = value;
            this.dataType = dataType;
            this.enabledStatusText = EnabledStatusText;
            this.disabledStatusText = DisabledStatusText;
            this.description = description;
            this.trailingText = string.Empty;
            this.longDescription = longDescription;
        }

        public PolicyItem(int key, string description, string longDescription, object value, PolicyDataType dataType, string EnabledStatusText, string DisabledStatusText, string trailingText)
        {
            this.key = key;
            this.value = value;
            this.dataType = dataType;
            this.enabledStatusText = EnabledStatusText;
            this.disabledStatusText = DisabledStatusText;
            this.description = description;
            this.trailingText = trailingText;
            this.longDescription = longDescription;
        }

        static PolicyItem()
        {
        }

        /// <summary>
        /// Compares the value's ToString result with two decoded constants using the string ==
        /// operator, which is ordinal and case-sensitive. A match replaces the value with a decoded
        /// label; otherwise the raw value text is followed by a decoded separator. Trailing text
        /// ends the result in every branch, and a null trailing text adds nothing because string
        /// concatenation treats null as empty. A null Value throws here.
        /// </summary>
        public override string ToString()
        {
            if (this.value.ToString() == TextHelpers.DecodeBase64Unicode("VAByAHUAZQA="))
            {
                return (TextHelpers.DecodeBase64Unicode("RQBuAGEAYgBsAGUAZAA=") + this.trailingText);
            }
            if (this.value.ToString() == TextHelpers.DecodeBase64Unicode("RgBhAGwAcwBlAA=="))
            {
                return (TextHelpers.DecodeBase64Unicode("RABpAHMAYQBiAGwAZQBkAA==") + this.trailingText);
            }
            // Fallback for any value whose text matches neither constant, for example a number.
            return (this.value.ToString() + TextHelpers.DecodeBase64Unicode("IAA=") + this.trailingText);
        }

        public string LongDescription
        {
            get
            {
                return this.longDescription;
            }
            set
            {
                this.longDescription = value;
            }
        }

        public string TrailingText
        {
            get
            {
                return this.trailingText;
            }
            set
            {
                this.trailingText = value;
            }
        }

        public string Description
        {
            get
            {
                return this.description;
            }
            set
            {
                this.description = value;
            }
        }

        public string DisabledStatusText
        {
            get
            {
                return this.disabledStatusText;
            }
            set
            {
                this.disabledStatusText = value;
            }
        }

        public PolicyDataType DataType
        {
            get
            {
                return this.dataType;
            }
            set
            {
                this.dataType = value;
            }
        }

        public int Key
        {
            get
            {
                return this.key;
            }
            set
            {
                this.key = value;
            }
        }

        /// <summary>
        /// Not checked against DataType, so any object can be stored.
        /// </summary>
        public object Value
        {
            get
            {
                return this.value;
            }
            set
            {
                this.value = value;
            }
        }

        public string EnabledStatusText
        {
            get
            {
                return this.enabledStatusText;
            }
            set
            {
                this.enabledStatusText = value;
            }
        }
    }
}
