' Defines four single-letter members; declaration order gives them the values 0 to 3.
Namespace BLL
Public Enum PublishType
 w
 p
 c
 a
End Enum

End Namespace
