''' <summary>
''' Lists target framework versions with Unknown as zero and later versions numbered higher.
''' </summary>
Public Enum DotNetVersions
    Unknown = 0
    dotNet11 = 1
    dotNet20 = 2
    dotNet30 = 3
    dotNet35 = 4
    dotNet35SP1 = 5
    dotNet40 = 6
End Enum
