''' <summary>
''' Positions in FormCallLog's small image list, which its constructor fills in this order:
''' 0 green, 1 warning, 2 forbidden, 3 prize, 4 audio downloaded, 5 audio not downloaded.
''' </summary>
Public Enum ImageListSmallIndex
    AudioDownLoaded = 4
    AudioNotDownLoaded = 5
End Enum
