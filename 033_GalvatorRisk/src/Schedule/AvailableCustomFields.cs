/*
 * Holds a list of custom fields, each pairing a field name and an alias with a CustomFieldNames
 * value; the constructor starts the list empty.
 */
using System.Collections.Generic;

namespace Galvator.Risk.Schedule
{
    public class CustomField
    {
        public string FieldName { get; set; }
        public string Alias { get; set; }
        public CustomFieldNames CustomFieldName { get; set; }
    }

    public class AvailableCustomFields
    {
        List<CustomField> m_CustomFields;
        public List<CustomField> CustomFields { get => m_CustomFields; set => m_CustomFields = value; }

        public AvailableCustomFields()
        {
            m_CustomFields = new List<CustomField>();
        }
    }
}
