namespace Selvolio.RaComfoBox.DataProvider.Model
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Linq.Expressions;
	using System.Threading.Tasks;

	/// <summary>
	/// Ein <see cref="IComfoBoxService"/> zum laden, editieren und speichern von ComfoBox Definitionen.
	/// </summary>
	public class RaComfoBoxDefinitionService : IComfoBoxService
	{
		internal DataService _service;
		protected Lazy<IDictionary<string, int>> _nameMap;

		/// <summary>
		/// Erzeugt eine Instanz von <see cref="RaComfoBoxDefinitionService"/>.
		/// </summary>
		public RaComfoBoxDefinitionService()
		{
			_service = new DataService();
			// The name map is built once, on first use, in non-thread-safe mode. Masks added later
			// are not found by this instance.
			_nameMap = new Lazy<IDictionary<string, int>>(() =>
			{
				return CreateNameMap();
			}, false);
		}
		/// <summary>
		/// Erzeugt die Name->ID map
		/// </summary>
		/// <returns>map</returns>
		private IDictionary<string, int> CreateNameMap()
		{
			var ids = this._service.GetMasks().Select(m => new { Id = m.Id, Name = m.Name });
			// sammelt alle namen falls duplikate
			var count = new Dictionary<string, int>();
			//resultmap
			var map = new Dictionary<string, int>();
			// Duplicate names are numbered. The first keeps "Name", the second becomes "Name1",
			// the third "Name2".
			foreach (var id in ids)
			{
				var currentId = id.Name;
				if (count.ContainsKey(id.Name))
				{
					count[currentId]++;
					currentId = id.Name + count[id.Name].ToString();	// '+ Index'
				}
				else
				{
					count[currentId] = 0;
				}
				map.Add(currentId, id.Id);
			}
			return map;
		}
		/// <summary>
		/// Läd die Definition zu einer ID.
		/// </summary>
		/// <param name="id">Die Key.</param>
		/// <returns>Die Definition.</returns>
		public virtual RaComfoBoxDefinition GetDefinitionById(int id)
		{
			var item = this._service.GetMask(id);
			if (item == null)
				return null;

			ColumnFormat formatToAssign = null;

			var result = new RaComfoBoxDefinition(item);
			// ReadMaskData may return a format stored with the data. It is applied after the mask
			// options and overrides them.
			foreach (var row in this._service.ReadMaskData(id, out formatToAssign))
			{
				result.Rows.Add(row);
			}
			
			// A single row whose first cell is empty counts as an empty list.
			if (result.Rows.Count() == 1)
			{
				if( result.Rows[0].GetValue(0).ToString() == string.Empty)
					result.Rows.RemoveAt(0);
			}

			if (formatToAssign != null)
				result.AssignAsUpdate(formatToAssign);
			return result;
		}

		/// <summary>
		/// Läd die Definition zu einem Namen.
		/// </summary>
		/// <param name="name">Der Name. Bei gleichnamigen COnfoboxen aus verschiedenen Verzeichnissen wird nur die erste geladen.</param>
		/// <returns>Die Definition.</returns>
		public virtual RaComfoBoxDefinition GetDefinitionByName(string name)
		{
			if (!_nameMap.Value.ContainsKey(name))
				return null;
			return this.GetDefinitionById(_nameMap.Value[name]);
		}

		/// <summary>
		/// Speichert den Inhalt und die Seitenformate einer Comfobox in der RaMaske.rmo.
		/// BEM: einige in der rmo definierte Formate werden nicht angepasst, da sie nicht fuer WPF relevant sind
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		/// <param name="saveOptions">Flag, ob die Seitenformatoptionen gespeichert werden sollen.</param>
		public virtual void SaveDefinition(RaComfoBoxDefinition definition, bool saveOptions)
		{
			// mal die alte rmo laden zum überschreiben (handelt sich wohl um eine verkürzte Darstellung der ehemaligen Combobox !)
			var toUpdate = this._service.GetMask(definition.Id);
			// The Id must exist in the mask storage. AssignTo writes only the drop-down,
			// number-mode and default fields.
			if (toUpdate == null)
				throw new KeyNotFoundException("Die Id der Definition ist unbekannt.");

			if (saveOptions)
			{
				definition.AssignTo(toUpdate.Format);
				this._service.SaveOptions(toUpdate);
			}

			// The rows are always rewritten, whether or not options are saved.
			this._service.WriteMaskData(definition.Id, definition.Rows);
		}

		/// <summary>
		/// Speichert den Inhalt und die Seitenformate einer Comfobox in der RaMaske asynchron!
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		/// <param name="saveOptions">Flag, ob die Seitenformatoptionen gespeichert werden sollen.</param>
		public Task SaveDefinitionAsync(RaComfoBoxDefinition definition, bool saveOptions)
		{
			// Runs on the thread pool. Exceptions surface through the returned Task.
			var t = Task.Factory.StartNew(() =>
			{
				this.SaveDefinition(definition, saveOptions);
			});
			return t;
		}

		/// <summary>
		/// Speichert die Optionen einer Comfobox in der RaMaske.rmo.
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		public void SaveOptions(RaComfoBoxDefinition definition)
		{
			// mal die alte rmo laden zum überschreiben (handelt sich wohl um eine verkürzte Darstellung der ehemaligen Combobox!)
			var toUpdate = this._service.GetMask(definition.Id);
			if (toUpdate == null)
				throw new KeyNotFoundException("Die Id der Definition ist unbekannt.");

			definition.AssignTo(toUpdate.Format);

			this._service.SaveOptions(toUpdate);
		}

		/// <summary>
		/// Speichert die Optionen einer Comfobox in der RaMaske.rmo asynchron.
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		public Task SaveOptionsAsync(RaComfoBoxDefinition definition)
		{
			var t = Task.Factory.StartNew(() =>
			{
				this.SaveOptions(definition);
			});
			return t;
		}
	}
}
