namespace SELVOLIO.Central.Masks
{
	/// <summary>
	/// This type has no members apart from its constructor.
	/// </summary>
	internal class RMMSKHelper
	{
		public RMMSKHelper()
		{
		} //constructor
	} //class RMMSKHelper
} //namespace
