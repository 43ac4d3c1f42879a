using System.Runtime.CompilerServices;

// The exporters are internal; the program's start and the tests call them as the view models' host does.
[assembly: InternalsVisibleTo("start")]
[assembly: InternalsVisibleTo("Tests.Cs")]
