' Declares a single data-adding action for implementers to provide.
Namespace GALRIRIX.GARTARO.Interop
  Public Interface IArbitrActions
    Sub AddData()
  End Interface
End Namespace
