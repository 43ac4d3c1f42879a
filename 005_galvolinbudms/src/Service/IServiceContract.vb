Option Strict On
Option Explicit On
Option Compare Binary

Imports System.ServiceModel

Namespace Service
  ''' <summary>
  ''' Interface mit obligatorischen Prozeduren, OperationContract (siehe unten)
  ''' </summary>
  ''' <remarks></remarks>
  <ServiceContract()>
  Public Interface IServiceContract
    ''' <summary>
    ''' Every contract that inherits this one, such as IWebAkteMethods, exposes both of these
    ''' operations.
    ''' </summary>
    <OperationContract()>
    Function IsAlive() As Boolean

    <OperationContract()>
    Sub ConnectionTerminationRequest()
  End Interface


End Namespace
