namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// Describes the layout and behaviour of an edit mask dialog.
    /// </summary>
    public interface IEditMaskDialogMeta
    {
        string Name { get; }

        int Columns { get; }

        int[] ColumnsMaxLength { get; }

        string[] ColCaptions { get; }

        /// <summary>
        /// The name stands as in the code.
        /// </summary>
        bool Ziffernwahl { get; }

        int SelectedIndexDefault { get; }

        /// <summary>
        /// Used alongside IsManyOfMany for multi-selection defaults.
        /// </summary>
        int[] SelectedIndexesDefault { get; }

        int? ColorColIndex { get; }

        string[] ColumnsValidChars { get; }

        bool EditEnabled { get; }

        bool IsManyOfMany { get; }
    }
}
