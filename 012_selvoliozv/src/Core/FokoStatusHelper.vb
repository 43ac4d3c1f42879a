Option Strict On

Namespace Core
''' <summary>
''' Stellt Eigenschaften für den FokoStatusEnum bereit
''' </summary>
Public Module FokoStatusHelper
	''' <summary>
	''' Eine Liste aller FokoStatus, die Bescheide darstellen
	''' </summary>
	Public ReadOnly Property Bescheide As IEnumerable(Of ZvTypes.FokoStatusEnum) = {
		ZvTypes.FokoStatusEnum.Mahnbescheid,
		ZvTypes.FokoStatusEnum.MahnbescheidAuto,
		ZvTypes.FokoStatusEnum.MahnbescheidArbG,
		ZvTypes.FokoStatusEnum.MahnbescheidHerkömmlich,
		ZvTypes.FokoStatusEnum.Vollstreckungsbescheid,
		ZvTypes.FokoStatusEnum.VbAuto,
		ZvTypes.FokoStatusEnum.VbArbG
		}
End Module
End Namespace
