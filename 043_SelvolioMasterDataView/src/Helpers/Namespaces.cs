// A namespace that ICaseFileNrCorrector.cs imports and that holds no type of this assembly.
namespace Selvolio.MasterData.View.ViewModels.ERP
{
}
