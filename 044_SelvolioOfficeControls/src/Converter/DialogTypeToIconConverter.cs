using System;
using System.Globalization;
using System.Windows.Data;
using Selvolio.Office.Word.Common;

namespace Selvolio.Office.Controls.Converter
{
	/// <summary>
	/// Konverterklasse für die Umwandlung von DialogType in ein Icon.
	/// </summary>
	internal class DialogTypeToIconConverter : IValueConverter
	{
		/// <summary>
		/// Konvertiert den DialogType in ein Icon.
		/// </summary>
		/// <param name="value">Der konvertierte Wert.</param>
		/// <param name="targetType">Der Typ des Zielwerts (nicht verwendet).</param>
		/// <param name="parameter">Der Konverterparameter (nicht verwendet).</param>
		/// <param name="culture">Die Kultur (nicht verwendet).</param>
		/// <returns>Das Icon für den DialogType.</returns>
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// The direct cast throws on null or on a value that is not a DialogType. Any enum
			// value without its own case falls back to the info icon.
			switch ((DialogType)value)
			{
				case DialogType.Info:
					// The relative paths are resolved against the location of the XAML that uses
					// this converter.
					return "../Resources/Dialog_Info.png";
				case DialogType.Warning:
					return "../Resources/Dialog_Warning.png";
				case DialogType.Question:
					return "../Resources/Dialog_Question.png";
				case DialogType.Error:
					return "../Resources/Dialog_Error.png";
				default:
					return "../Resources/Dialog_Info.png";
			}
		}

		/// <summary>
		/// Konvertierung rückwärts ist nicht implementiert.
		/// </summary>
		/// <exception cref="NotImplementedException">Wird immer ausgelöst.</exception>
		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// Only usable in one-way bindings, because a two-way binding would call this method
			// and throw.
			throw new NotImplementedException();
		}
	}
}
