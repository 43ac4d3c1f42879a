/*
 * Picks the service for a mask id: merged ids get a fresh merged service on each call, and all
 * other ids share one lazily created ordinary service.
 */
namespace Selvolio.RaComfoBox.DataProvider.Model
{
	using System;
	using System.Linq.Expressions;

	public class RaComfoBoxDefinitionServiceFactory
	{
		private static readonly Lazy<RaComfoBoxDefinitionService> OrdinaryService = new Lazy<RaComfoBoxDefinitionService>();

		public static IComfoBoxService Create(int maskId)
		{
			if (RaComfoBoxMergedDefinitionService.IdToMergedMaskNames.ContainsKey(maskId))
			{
				return new RaComfoBoxMergedDefinitionService();
			}
			else
			{
				return OrdinaryService.Value;
			}
		}
	}
}
