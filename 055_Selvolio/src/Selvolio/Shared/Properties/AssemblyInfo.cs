using System.Windows;

// The default styles of PreviewControl, PreviewControlEx, AnnotationPopup and RaFlipControl are in Themes/Generic.xaml.
[assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)]
