// The namespace that DropboxWizardWindow.xaml.cs imports; the window binds to itself, so no type of it is used.
namespace talrevik.common.dropbox.View.ViewModels { }
