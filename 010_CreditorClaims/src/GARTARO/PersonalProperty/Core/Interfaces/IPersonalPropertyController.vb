Imports GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization

Namespace GARTARO.PersonalProperty.Core.Interfaces
''' <summary>Stores the objects of a citizen debtor's property.</summary>
Public Interface IPersonalPropertyController
    ''' <summary>Adds the real estate object to the procedure's personal property; its id.</summary>
    Function CreateImmovableObject(ByVal manprocId As Guid, ByVal item As ImmovableItem) As Guid
    ''' <summary>The procedure's objects of the citizen's property.</summary>
    Function GetPersonalPropertyList(ByVal manprocId As Guid) As IList(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyItem)
    ''' <summary>The groups of the citizen's property.</summary>
    Function GetPersonalPropertyGroups() As List(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup)
End Interface
End Namespace
