''' <summary>
''' Kinds of face load, numbered from 1: force per area, global or local, or force per length.
''' </summary>
Enum FaceThingType
    ForcePerAreaGlobal = 1
    ForcePerAreaLocal = 2
    ForcePerLengthGlobal = 3
End Enum
