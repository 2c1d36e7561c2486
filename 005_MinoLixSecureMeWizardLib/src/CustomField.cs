/*
 * Serializable record of one custom field: an integer key, a caption and a FieldType, each stored
 * and returned by a read-write property with no checks.
 */
using System;
using MinoLix.SecureMe.Entities;

namespace MinoLix.SecureMe.WizardLib
{
    [Serializable]
    public class CustomField
    {
        private FieldType m_FieldType;
        private string m_Caption;
        private int m_Key;

        /// <summary>
        /// A public parameterless constructor is what XmlSerializer needs to create instances while
        /// reading XML; fields keep their defaults (key 0, null caption) until set.
        /// </summary>
        public CustomField()
        {
        }

        public CustomField(int key, string caption, FieldType fieldType)
        {
            m_Key = key;
            m_Caption = caption;
            m_FieldType = fieldType;
        }

        public int Key
        {
            get
            {
                return m_Key;
            }
            set
            {
                m_Key = value;
            }
        }

        public string Caption
        {
            get
            {
                return m_Caption;
            }
            set
            {
                m_Caption = value;
            }
        }

        public FieldType CustomFieldType
        {
            get
            {
                return m_FieldType;
            }
            set
            {
                m_FieldType = value;
            }
        }
    }
}
