namespace talrevik.central
{
	/// <summary>Names of the suite's modules as the user sees them.</summary>
	public static class Assemblies
	{
		public static class E_Brief
		{
			public const string Title = "E-Brief";
		}
	}
}
