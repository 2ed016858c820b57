''' <summary>
''' Defines the numeric codes that label media: media kind, video codec and frame subtype, audio
''' format tag and audio subtype.
''' </summary>
Public Enum MediaTypeEnum
    VIDEO = 0
    AUDIO = 1
End Enum


Public Enum VideoTypeEnum
    MJPEG = 1
    MPEG = 2
    H264 = 3
    SAVED = 99
End Enum

''' <summary>
''' Values sit in blocks of ten per codec: MJPEG 1, MPEG 11 to 13, H264 21 to 25.
''' </summary>
Public Enum VideoSubTypeEnum
    MJPEG = 1
    MPEGI = 11
    MPEGP = 12
    MPEGB = 13
    H264IDR = 21
    H264I = 22 'Intra
    H264P = 23 'Predicted
    H264B = 24 'Bi-Predictive
    H264SEI = 25 'SEI - video info
End Enum

Public Enum AudioFormatTagEnum
    G711TAG1 = 495
    G711TAG2 = 496
    G726TAG1 = 751
    G726TAG2 = 1007
    AACTAG = 255
    DVI4TAG = 10005
End Enum

Public Enum AudioSubTypeEnum
    'naming convention codec _ samplerate / 1000 . bitrate / 1000
    G711_64 = 1
    G726_32 = 2
    G726_24 = 3
    G711A_64 = 4

    ''' <summary>
    ''' Codes 10 to 13 repeat the order of codes 1 to 4 with an S prefix.
    ''' </summary>
    SG711_64 = 10
    SG726_32 = 11
    SG726_24 = 12
    SG711A_64 = 13

    SAAC_8_8 = 20
    SAAC_8_12 = 21
    SAAC_8_16 = 22
    SAAC_8_24 = 23
    SAAC_8_32 = 24

    ''' <summary>
    ''' By the naming rule above, SAAC_16_48 reads as sample rate 16 and bitrate 48.
    ''' </summary>
    SAAC_16_12 = 25
    SAAC_16_16 = 26
    SAAC_16_24 = 27
    SAAC_16_32 = 28
    SAAC_16_48 = 29
    SAAC_16_64 = 30

    SAAC_32_16 = 31
    SAAC_32_24 = 32
    SAAC_32_32 = 33
    SAAC_32_48 = 34
    SAAC_32_64 = 35
    SAAC_32_128 = 36

    DVI4_32 = 40

End Enum
