namespace galvolin.ui
{
	/// <summary>
	/// The edit part of XPComfoBaseNew: an XPTextBox (border colour, font that follows the height).
	/// </summary>
	internal class InternalTextBoxBase : XPTextBox
	{
	}
}
