namespace Selvolio.RaComfoBox.DataProvider.Model
{
	/// <summary>
	/// Die Datentypen, die aktiv sind.
	/// </summary>
	public enum RaComfoBoxColumnDataType
	{
		/// <summary>
		/// Text
		/// </summary>
		Text = 0,
		/// <summary>
		/// Ganzzahl bzw. mit Genies 1-2-3
		/// </summary>
		Integer = 1,
		/// <summary>
		/// Farbe
		/// </summary>
		Color = 2,
	}
}
