''' <summary>
''' Three choices, pclNone, pclCommandLineArgs and pclCommandLinePairs, valued 0, 1 and 2.
''' </summary>
Public Enum enumParseCommandLine
    pclNone
    pclCommandLineArgs
    pclCommandLinePairs
End Enum
