using Selvolio.RaComfoBox.DataProvider.Model;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
	/// <summary>
	/// Default implementation
	/// </summary>
	internal class SpecialCaseMaskBase
	{
		/// <summary>
		/// Id of the mask the logic fullfils
		/// </summary>
		public int MaskId { get; set; }

		public string HelpKeyword { get; set; }

		public string Helpfile { get; set; }

		/// <summary>
		/// Default help keyword and file, used for every mask id not listed in the factory.
		/// </summary>
		public SpecialCaseMaskBase(int maskId)
		{
			MaskId = maskId;
			HelpKeyword = "7000";
			Helpfile = "https://help.example/wiki2/index.php/Auswahlliste_bearbeiten:_E-Eingangsf%C3%A4cher";
		}

		/// <summary>
		/// create a content table
		/// </summary>
		/// <param name="def">current definition</param>
		/// <param name="index">index of the selected value</param>
		/// <returns>datatable of the content</returns>
		public virtual DataTable CreateContent(RaComfoBoxDefinition def, out int index)
		{
			// The first cell is cast to string, so the first column must hold strings or be null.
			var dataTable = def.CreateContent(out index);

			// add an empty row as first row (if the first row is not empty)
			if (dataTable.Rows.Count > 0 && !string.IsNullOrWhiteSpace((string)dataTable.Rows[0][0]))
			{
				var row = dataTable.NewRow();
				for (int i = 0; i < row.ItemArray.Length; i++ )
				{
					row[i] = (object) string.Empty;
				}
				dataTable.Rows.InsertAt(row, 0);
			}

			//+1 : because an empty row is added as a first row, all indexes must be incremented
			index = index+1;

			return dataTable;
		}

		/// <summary>
		/// new value for autoIncrementColumn
		/// </summary>
		/// <returns>new value</returns>
		public virtual string GetNextValue(IEnumerable<string> keys, RaComfoBoxDefinition currentDefinition)
		{
			// Returns the smallest number from 1 to MaxRows whose formatted text is not already a
			// key. For example, with format "00" and keys "01", "02" and "04", the result is "03".
			// When all numbers are used, FirstOrDefault gives 0 and the method returns an empty
			// string.
			var newValue =
				Enumerable.Range(1, currentDefinition.MaxRows)
						  .ToList()
						  .FirstOrDefault(
							  i =>
								!keys.Contains(i.ToString(currentDefinition.NumberFormat)));
			if (newValue != 0)
			{
				return newValue.ToString(currentDefinition.NumberFormat);
			}
			return string.Empty;
		}
	}
}
