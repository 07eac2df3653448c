' Defines five single-letter members; declaration order gives them the values 0 to 4.
Namespace BLL
Public Enum CommentStatus
    n
    a
    r
    c
    s
End Enum
End Namespace
