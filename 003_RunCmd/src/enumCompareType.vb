''' <summary>
''' Labels text encodings, with ctUNKNOWN as 0 and the other members numbered upward from 1.
''' </summary>
Public Enum enumCompareType

    ctUNKNOWN

    ctUTF7

    ctUTF8

    ctUTF16

    ctUTF16B

    ctUTF32

End Enum
