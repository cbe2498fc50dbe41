' Assigns three Liml format versions the fixed integer values 0, 1 and 2.
#Region ""
#End Region


Public Enum LimlFormatVersion
    LisaV7 = 0
    Bridador1 = 1
    BridadorCurrent = 2
End Enum
