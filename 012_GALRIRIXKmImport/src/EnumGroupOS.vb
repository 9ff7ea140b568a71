''' <summary>
''' Lists five asset groups, numbered 1 to 5, with no zero member.
''' </summary>
Public Enum EnumGroupOS
    Building = 1
    Construction = 2
    ControlMeans = 3
    MachineryAndEquipment = 4
    Cars = 5
End Enum
