namespace MinoLix.Controls.FlexForm.Data
{
    using MinoLix.Controls.FlexForm.Data.Definition;

    /// <summary>
    /// A field of the flexible form; its type decides the control that edits it.
    /// </summary>
    public class Field
    {
        public FieldDataType DataType { get; set; }
    }
}
