using System.Windows;

// The default templates of RaComfoBox and RaComfoBoxEx are in Themes/Generic.xaml of this assembly.
[assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)]
