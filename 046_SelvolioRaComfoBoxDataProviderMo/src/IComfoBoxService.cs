namespace Selvolio.RaComfoBox.DataProvider.Model
{
	using System.Threading.Tasks;
	/// <summary>
	/// Interface für Services, die ComfoBoxen editieren
	/// </summary>
	public interface IComfoBoxService
	{
		/// <summary>
		/// Läd die Definition zu einer ID.
		/// </summary>
		/// <param name="id">Die DB-Id.</param>
		/// <returns>Die Definition.</returns>
		RaComfoBoxDefinition GetDefinitionById(int id);

		/// <summary>
		/// Läd die Definition zu einem Namen.
		/// </summary>
		/// <param name="name">Der Name. Bei gleichnamigen COnfoboxen aus verschiedenen Verzeichnissen wird nur die erste geladen.</param>
		/// <returns>Die Definition.</returns>
		RaComfoBoxDefinition GetDefinitionByName(string name);

		/// <summary>
		/// Speichert den Inhalt und die Seitenformate einer Comfobox in der RaMaske.rmo.
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		/// <param name="saveOptions">Flag, ob die Seitenformatoptionen gespeichert werden sollen.</param>
		void SaveDefinition(RaComfoBoxDefinition definition, bool saveOptions);

		/// <summary>
		/// Speichert den Inhalt und die Seitenformate einer Comfobox in der RaMaske.rmo.
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		/// <param name="saveOptions">Flag, ob die Seitenformatoptionen gespeichert werden sollen.</param>
		Task SaveDefinitionAsync(RaComfoBoxDefinition definition, bool saveOptions);

		/// <summary>
		/// Speichert die Optionen einer Comfobox in der RaMaske.rmo.
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		void SaveOptions(RaComfoBoxDefinition definition);

		/// <summary>
		/// Speichert die Optionen einer Comfobox in der RaMaske.rmo, asynchron.
		/// </summary>
		/// <param name="definition">Die Definition.</param>
		Task SaveOptionsAsync(RaComfoBoxDefinition definition);
	}
}
