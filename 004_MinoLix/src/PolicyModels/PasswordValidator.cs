/*
 * Keeps eleven policy settings as PolicyItem objects in one list, each found by its numeric key,
 * and exposes them as typed properties that convert the item's object value to int, bool or string
 * on every read. LoadPolicies overwrites the defaults with values fetched from the policy service,
 * parsing the text into each item's data type. SavePolicies writes every item back as
 * invariant-culture text, so the two calls round-trip. Setters change only the in-memory item
 * until SavePolicies runs. IsComplexEnough is a standalone static check that classifies each
 * password character and then scans for forbidden words.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using MinoLix.SecureMe.Entities;
using MinoLix.SecureMe.Services;
using PolicyEntities;

namespace PolicyModels
{
    /// <summary>
    /// The component's policies: one PolicyItem per setting, edited in place, loaded and saved
    /// through the policy service. Until LoadPolicies runs every policy is off.
    /// </summary>
    internal class PasswordValidator : IPolicyCollection
    {
        /// <summary>
        /// Each class is its own bit, so classes combine with | and are tested with &amp;; All is
        /// 1|2|4|8 = 15.
        /// </summary>
        [Flags]
        internal enum PasswordCharacterClasses
        {
            None = 0,
            Lower = 1,
            Upper = 2,
            Digit = 4,
            Symbol = 8,
            All = Lower | Upper | Digit | Symbol
        }

        /// <summary>
        /// These defaults hold until LoadPolicies replaces them. The keys 1 to 11 are what the
        /// properties below and the stored rows are matched on, so each key must stay unique and
        /// agree with the store.
        /// </summary>
        private readonly List<PolicyItem> items = new List<PolicyItem>
        {
            Item(1, "Maximum logon attempts", 0, PolicyDataType.Number, "attempts"),
            Item(2, "Account lockout threshold", 0, PolicyDataType.Number, "failed logons"),
            Item(3, "Account lockout duration", 30, PolicyDataType.Number, "minutes"),
            Item(4, "Choose the user from a list at logon", false, PolicyDataType.Boolean, string.Empty),
            Item(5, "Welcome message", string.Empty, PolicyDataType.Text, string.Empty),
            Item(6, "Minimum password length", 0, PolicyDataType.Number, "characters"),
            Item(7, "Password expires after", 0, PolicyDataType.Number, "days"),
            Item(8, "Prompt for a new password before expiry", 0, PolicyDataType.Number, "days"),
            Item(9, "Log failed logons", false, PolicyDataType.Boolean, string.Empty),
            Item(10, "Enforce password history", 0, PolicyDataType.Number, "passwords"),
            Item(11, "Password must meet complexity requirements", false, PolicyDataType.Boolean, string.Empty)
        };

        /// <summary>
        /// Builds an item with no extra texts: the description fills two constructor slots, and two
        /// others get empty strings.
        /// </summary>
        private static PolicyItem Item(int key, string description, object value, PolicyDataType type, string unit)
        {
            return new PolicyItem(key, description, description, value, type, string.Empty, string.Empty, unit);
        }

        /// <summary>
        /// Linear search that returns null for a key not in the list. The typed properties would
        /// turn that null into a NullReferenceException, so they use only keys 1 to 11.
        /// </summary>
        private PolicyItem Find(int key)
        {
            return items.Find(delegate(PolicyItem item) { return item.Key == key; });
        }

        /// <summary>
        /// Works whether Value holds an int, as set by a setter or LoadPolicies, or numeric text;
        /// anything else throws from Convert.
        /// </summary>
        private int Number(int key)
        {
            return Convert.ToInt32(Find(key).Value, CultureInfo.InvariantCulture);
        }

        private bool Flag(int key)
        {
            return Convert.ToBoolean(Find(key).Value, CultureInfo.InvariantCulture);
        }

        public void LoadPolicies()
        {
            // Makes one service call per load. Stored keys that match no item are skipped, and
            // items with no stored row keep their current value.
            foreach (IPolicy stored in ServiceCreator.GetPolicyService().GetPolicies())
            {
                PolicyItem item = Find(stored.Key);
                if (item == null)
                    continue;
                // Values come from the store as text and are parsed back into the type the item
                // declares. Text that does not parse, such as an empty string for a Number item,
                // throws FormatException and leaves the items processed so far already changed.
                string text = Convert.ToString(stored.Value, CultureInfo.InvariantCulture);
                if (item.DataType == PolicyDataType.Number)
                    item.Value = int.Parse(text, CultureInfo.InvariantCulture);
                else if (item.DataType == PolicyDataType.Boolean)
                    item.Value = bool.Parse(text);
                else
                    item.Value = text;
            }
        }

        public void SavePolicies()
        {
            // Every item is written, changed or not, with one SavePolicy call each. The invariant
            // culture gives text such as "30" or "True", which LoadPolicies parses back.
            IPolicyService service = ServiceCreator.GetPolicyService();
            foreach (PolicyItem item in items)
                service.SavePolicy(item.Key, Convert.ToString(item.Value, CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Each property reads and writes its item by key; a setter changes only memory until
        /// SavePolicies.
        /// </summary>
        public int MaxLogOnAttempts { get { return Number(1); } set { Find(1).Value = value; } }
        public int AccountLockoutThreshold { get { return Number(2); } set { Find(2).Value = value; } }
        public int AccountLockoutDuration { get { return Number(3); } set { Find(3).Value = value; } }
        public bool UseComboForLogOn { get { return Flag(4); } set { Find(4).Value = value; } }
        public string WelcomeMessage { get { return Convert.ToString(Find(5).Value, CultureInfo.InvariantCulture); } set { Find(5).Value = value; } }
        public int MinimumPasswordLength { get { return Number(6); } set { Find(6).Value = value; } }
        public int PasswordExpirationDays { get { return Number(7); } set { Find(7).Value = value; } }
        public int PasswordChangePromptDays { get { return Number(8); } set { Find(8).Value = value; } }
        public bool LogFailedLogins { get { return Flag(9); } set { Find(9).Value = value; } }
        public int EnforcePasswordHistory { get { return Number(10); } set { Find(10).Value = value; } }
        public bool PasswordComplexityRequired { get { return Flag(11); } set { Find(11).Value = value; } }

        /// <summary>
        /// Yields the list's own items in key order, not copies.
        /// </summary>
        public IEnumerator<IPolicy> GetEnumerator()
        {
            foreach (PolicyItem item in items)
                yield return item;
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// True when the password holds a character of every class asked for and contains none of
        /// the forbidden words (empty words are skipped; case is ignored).
        /// </summary>
        internal static bool IsComplexEnough(string password, PasswordCharacterClasses required, string[] forbiddenWords)
        {
            // Each character sets exactly one bit. The checks run lower, upper, digit in that
            // order, and anything else, including spaces, counts as Symbol.
            PasswordCharacterClasses found = PasswordCharacterClasses.None;
            foreach (char c in password)
            {
                if (char.IsLower(c))
                    found |= PasswordCharacterClasses.Lower;
                else if (char.IsUpper(c))
                    found |= PasswordCharacterClasses.Upper;
                else if (char.IsDigit(c))
                    found |= PasswordCharacterClasses.Digit;
                else
                    found |= PasswordCharacterClasses.Symbol;
            }
            // Passes when every required bit is set. For example, "abc1" gives Lower|Digit = 5,
            // which meets required Lower|Digit (5 & 5 == 5) but not Lower|Upper (5 & 3 = 1). With
            // required None this test always passes.
            if ((found & required) != required)
                return false;

            foreach (string word in forbiddenWords)
            {
                // Empty words must be skipped because IndexOf with an empty string returns 0 and
                // would reject every password. For example, "MyAdmin1" is rejected by the word
                // "admin".
                if (word.Length > 0 && password.IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0)
                    return false;
            }
            return true;
        }
    }
}
