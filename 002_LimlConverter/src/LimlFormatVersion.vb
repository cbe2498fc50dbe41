' Names the Liml file format versions that WriteLimlFile calls receive.
Option Explicit On

Public Enum LimlFormatVersion
    v7
    v8
End Enum
