using System.Runtime.CompilerServices;
using System.Windows;

// The number corrector is internal; the program's start and the tests call it as the number box does.
[assembly: InternalsVisibleTo("start")]
[assembly: InternalsVisibleTo("Tests.Cs")]
// The controls' default styles stand in Themes/Generic.xaml.
[assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)]
