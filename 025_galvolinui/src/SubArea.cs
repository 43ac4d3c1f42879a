namespace galvolin.ui
{
    /// <summary>
    /// The text area of a letterhead or form page (tenths of a millimetre) and its font, where
    /// printed text continues.
    /// </summary>
    public class SubArea
    {
        public float Top;
        public float Left;
        public float Width;
        public float Height;
        public string Font = "";
        public float FontSize;
    }
}
