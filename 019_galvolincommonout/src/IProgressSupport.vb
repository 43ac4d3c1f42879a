' Lets an object publish Progress events with minimum, maximum and current value.
Imports galvolin.common.contracts


Public Interface IProgressSupport

	Event Progress As EventHandler(Of Progress)

End Interface
