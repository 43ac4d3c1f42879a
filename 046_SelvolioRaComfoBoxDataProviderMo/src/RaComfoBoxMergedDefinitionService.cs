/*
 * Loads several masks listed in one semicolon-separated entry as one combined definition, and
 * saves only the first mask's share back. A merged id resolves to its name list, and the first
 * mask becomes the result. MergeIn adds the other masks' rows and widens the column sizes.
 * MaskIdToDataRows keeps each loaded mask's rows, and SaveDefinition uses it to strip borrowed
 * rows, so a save must follow a merged load on the same instance.
 */
namespace Selvolio.RaComfoBox.DataProvider.Model
{
	using galvolin.common.ramain;
	using System;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Linq;
	using System.Linq.Expressions;

	/// <summary>
	/// Ein <see cref="IComfoBoxService"/> zum laden, editieren und speichern von ComfoBox Definitionen.
	/// </summary>
	internal class RaComfoBoxMergedDefinitionService : RaComfoBoxDefinitionService
	{
		/// <summary>
		/// temporär um Masken zusammenzufassen, wird noch gebraucht
		/// </summary>
		public static readonly Dictionary<int, string> IdToMergedMaskNames = new Dictionary<int, string>() { { 10000, "maskor;KorBN;KorG;KorGU;KorI;KorM;maskorMG;KorMU;KorW;KorWN" } };

		public RaComfoBoxMergedDefinitionService()
		{
			
		}

		/// <summary>
		/// Only id 10000 is merged; every other id, including the single masks loaded by name
		/// below, goes to the base loader.
		/// </summary>
		public override RaComfoBoxDefinition GetDefinitionById(int id)
		{
			if (IdToMergedMaskNames.ContainsKey(id))
			{
				return GetDefinitionByName(IdToMergedMaskNames[id]);
			}
			else
			{
				return base.GetDefinitionById(id);
			}
		}

		/// <summary>
		/// Die Daten der Masken, die zusammengelegt werden ergeben am Schluss das Result
		/// </summary>
		private readonly Dictionary<int, IList<string[]>> MaskIdToDataRows = new Dictionary<int, IList<string[]>>();

		/// <summary>
		/// Zsuammenlegen von Masken
		/// </summary>
		public override RaComfoBoxDefinition GetDefinitionByName(string combinedNames)
		{
			// Empty segments are dropped; the first name decides which mask receives the merged
			// rows and later saves.
			string[] nameParts = combinedNames.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

			if (nameParts.Length == 0)
			{
				throw new ArgumentException("invalid param");
			}

			if (!_nameMap.Value.ContainsKey(nameParts[0]))
			{
				throw new ArgumentException("first mask could not be found " + nameParts[0]);
			}

			int firstId = _nameMap.Value[nameParts[0]];
			RaComfoBoxDefinition result = GetDefinitionById(_nameMap.Value[nameParts[0]]);
			// Rows are copied because MergeIn replaces result.Rows; Add throws on a repeated id,
			// so one instance supports a single merged load.
			MaskIdToDataRows.Add(firstId, new List<string[]>(result.Rows));

			MergeIn(nameParts.Skip(1).ToList(), result);

			return result;
		}


		/// <summary>
		/// Verschmestzen der ersten Daten mit zweiten und folgenden
		/// </summary>
		private void MergeIn(List<string> toMerge, RaComfoBoxDefinition resultDefinition)
		{
			// Names missing from the name map are skipped silently, unlike the first name, which
			// throws.
			List<RaComfoBoxDefinition> masksToMergeIn = toMerge
				.Select(name =>
				{
					if (_nameMap.Value.ContainsKey(name))
					{
						return GetDefinitionById(_nameMap.Value[name]);
					}
					return null;
				})
				.Where(x => x != null).ToList();

			foreach (RaComfoBoxDefinition mask in masksToMergeIn)
			{
				MaskIdToDataRows.Add(mask.Id, mask.Rows);
			}

			// A row is taken when its first cell is non-empty and not yet a first cell of the
			// result, compared case-insensitively; rows from the other masks are not checked
			// against each other.
			IEnumerable<string[]> rowToAdd = masksToMergeIn
				.SelectMany(
					y => y.Rows
						.Where(
							b =>
								//  Erste Spalte sollte keine leere sein und ...
								!string.IsNullOrEmpty(b[0])
								//... auch aus anderem Datensatz noch nicht vorhanden sein
								&& !resultDefinition.Rows.Any(a => string.Equals(a[0], b[0], StringComparison.OrdinalIgnoreCase))
							)
				);
			
			//befüllen
			resultDefinition.Rows = resultDefinition.Rows.Where(x => !string.IsNullOrEmpty(x[0])).Concat(rowToAdd)
				.OrderBy(x => x[0])
				.ToList();

			var allMasks = masksToMergeIn.Concat(new List<RaComfoBoxDefinition>() { resultDefinition })
				.ToList();

			for (int i = 0; i < resultDefinition.ColumnDefinitions.Count; i++)
			{
				var columnDef = resultDefinition.ColumnDefinitions[i];
				// Each column gets the largest size at that index over all masks, with 0 for masks
				// that have fewer columns; sizes 20, 35 and 0 give 35.
				columnDef.DataSize = allMasks
					.Select(x =>
					{
						if (i < x.ColumnDefinitions.Count)
							return x.ColumnDefinitions[i].DataSize;
						return 0;
					})
					.Max();
			}
		}

		/// <summary>
		/// Speichert die Definition ohne die aus den anderen Masken übernommenen Zeilen
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		/// <param name="saveOptions">Flag, ob die Seitenformatoptionen gespeichert werden sollen.</param>
		public override void SaveDefinition(RaComfoBoxDefinition definition, bool saveOptions)
		{
			var toUpdate = this._service.GetMask(definition.Id);
			if (toUpdate == null)
				throw new KeyNotFoundException("Die Id der Definition ist unbekannt.");

			if (saveOptions)
			{
				definition.AssignTo(toUpdate.Format);
				this._service.SaveOptions(toUpdate);
			}

			// Borrowed rows are the other masks' rows that do not match a row of the first mask by
			// full content. Example: first [A,1], other [B,2] gives {[B,2]}; an edited [B,3] no
			// longer matches and is saved into the first mask.
			var uneditableRows = MaskIdToDataRows.Skip(1).SelectMany(x => x.Value).Except(
				MaskIdToDataRows.FirstOrDefault().Value, new EnumerableComparer<string>()
				).ToList();

			// Except also drops duplicates, so identical rows are written once.
			var rowsToSave = definition.Rows.Except(uneditableRows, new EnumerableComparer<string>()).Cast<string[]>().ToList();

			Debug.WriteLine("Originals: " + MaskIdToDataRows.First().Value.Count.ToString());
			Debug.WriteLine("ToSave: " + rowsToSave.Count.ToString());

			foreach (var item in rowsToSave)
			{
				Debug.WriteLine(string.Join(",", item));
			}

			this._service.WriteMaskData(definition.Id, rowsToSave);
		}
	}

	public class EnumerableComparer<T> : IEqualityComparer<IEnumerable<T>>
	{
		public bool Equals(IEnumerable<T> x, IEnumerable<T> y)
		{
			return x == y || (x != null && y != null && x.SequenceEqual(y));
		}

		public int GetHashCode(IEnumerable<T> obj)
		{
			// Summing element hashes ignores order but stays consistent with Equals.
			return obj == null ? 0 : obj.Select(e => e != null ? e.GetHashCode() : 0).Aggregate(0, (a, b) => a + b);
		}
	}
}
