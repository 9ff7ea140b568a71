Imports GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization

Namespace GARTARO.PersonalProperty.Core.Interfaces
''' <summary>Stores the objects of a citizen debtor's property.</summary>
Public Interface IPersonalPropertyController
    ''' <summary>Adds the real estate object to the procedure's personal property; its id.</summary>
    Function CreateImmovableObject(ByVal manprocId As Guid, ByVal item As ImmovableItem) As Guid
End Interface
End Namespace
