' Holds the BDaq event codes and event-name strings as compile-time constants, grouped into A/D,
' D/A, digital and counter regions. Nothing executes here: the class has no state and no methods,
' so callers read each value as Events.Member. Every EvtXXXX constant's suffix is the hexadecimal
' form of its value, for example Evt2803 = 10243 = 0x2803. The counter region adds ...Base values;
' adding an index to a base gives the matching Evt code. Code numbers and name strings are
' separate constants, and no member maps one to the other.
Imports Automation.BDaq
''' <summary>BDaq 事件代碼常數。請參考BDaq .NET文件 </summary>
Public NotInheritable Class Events
    ''' <summary>
    ''' The private constructor and NotInheritable together mean the class can be neither created
    ''' nor derived from. Every member is a Const and therefore Shared, so the class serves only as
    ''' a namespace for these values.
    ''' </summary>
    Private Sub New()
    End Sub
    '   Max Group Code = 0xFFFE
#Region "Reserved"
    ''' <summary>
    ''' ReservedLow and ReservedHigh span the full unsigned 16-bit range, 0 to 65535 (0x0000 to
    ''' 0xFFFF). Every code declared below lies inside that range.
    ''' </summary>
    Public Const ReservedLow As Integer = 0
    ''' <summary>
    ''' 65535 is one above MaxGroupCode (65534), so a value equal to ReservedHigh is higher than the
    ''' group-code maximum declared at the end of the class.
    ''' </summary>
    Public Const ReservedHigh As Integer = 65535
#End Region

#Region "A/D Operation"

    ''' <summary>
    ''' 0x1800 = 1×4096 + 8×256 = 6144, so Evt1800 is 6144 and Evt1801 is the next value, 6145.
    ''' These two codes are the entire A/D group.
    ''' </summary>
    Public Const Evt1800 As Integer = 6144
    Public Const Evt1801 As Integer = 6145

    ''' <summary>
    ''' No member of the class links these buffer names to Evt1800 or Evt1801. Any pairing of a name
    ''' with a code has to be made by the caller.
    ''' </summary>
    Public Const AiBuffer1FullName As String = "ADS_EVT_AI_BUFFER1_FULL"
    Public Const AiBuffer2FullName As String = "ADS_EVT_AI_BUFFER2_FULL"

#End Region

#Region "D/A Operation"

    ''' <summary>
    ''' Eight consecutive codes, 10240 to 10247 (0x2800 to 0x2807). The first value works out as
    ''' 0x2800 = 2×4096 + 8×256 = 10240, and each following constant adds 1.
    ''' </summary>
    Public Const Evt2800 As Integer = 10240
    Public Const Evt2801 As Integer = 10241
    Public Const Evt2802 As Integer = 10242
    Public Const Evt2803 As Integer = 10243
    Public Const Evt2804 As Integer = 10244
    Public Const Evt2805 As Integer = 10245
    Public Const Evt2806 As Integer = 10246
    Public Const Evt2807 As Integer = 10247

    ''' <summary>
    ''' As in the A/D region, these name strings stand alone and are not tied to any of the Evt28xx
    ''' codes above.
    ''' </summary>
    Public Const AoBuffer1EmptyName As String = "ADS_EVT_AO_BUFFER1_EMPTY"
    Public Const AoBuffer2EmptyName As String = "ADS_EVT_AO_BUFFER2_EMPTY"

#End Region

#Region "Digital Operation"

    ''' <summary>
    ''' Evt3000 = 12288 (0x3000) starts a contiguous run that ends at Evt307F = 12415. The rest of
    ''' that run, Evt3001 onward, is declared further down as Decimal rather than Integer.
    ''' </summary>
    Public Const Evt3000 As Integer = 12288

    ''' <summary>
    ''' Eight digital-input interrupt names for indices 0 to 7. This region declares no integer
    ''' constants with matching member names for them.
    ''' </summary>
    Public Const InterruptDi0Name As String = "ADS_EVT_INTERRUPT_DI0"
    Public Const InterruptDi1Name As String = "ADS_EVT_INTERRUPT_DI1"
    Public Const InterruptDi2Name As String = "ADS_EVT_INTERRUPT_DI2"
    Public Const InterruptDi3Name As String = "ADS_EVT_INTERRUPT_DI3"
    Public Const InterruptDi4Name As String = "ADS_EVT_INTERRUPT_DI4"
    Public Const InterruptDi5Name As String = "ADS_EVT_INTERRUPT_DI5"
    Public Const InterruptDi6Name As String = "ADS_EVT_INTERRUPT_DI6"
    Public Const InterruptDi7Name As String = "ADS_EVT_INTERRUPT_DI7"

    ''' <summary>
    ''' InterruptIdi0 to InterruptIdi7 are 13312 to 13319 (0x3400 to 0x3407). InterruptIdi16 and
    ''' InterruptIdi17 skip ahead to 13328 and 13329, which is 13312 plus the index, since 13312 +
    ''' 16 = 13328.
    ''' </summary>
    Public Const InterruptIdi0 As Integer = 13312
    Public Const InterruptIdi1 As Integer = 13313
    Public Const InterruptIdi2 As Integer = 13314
    Public Const InterruptIdi3 As Integer = 13315
    Public Const InterruptIdi4 As Integer = 13316
    Public Const InterruptIdi5 As Integer = 13317
    Public Const InterruptIdi6 As Integer = 13318
    Public Const InterruptIdi7 As Integer = 13319
    Public Const InterruptIdi16 As Integer = 13328
    Public Const InterruptIdi17 As Integer = 13329

    ''' <summary>
    ''' There are ten InterruptIdiN codes and ten InterruptIdiNName strings. The only thing pairing
    ''' each code with its name is the shared index in the member names.
    ''' </summary>
    Public Const InterruptIdi0Name As String = "ADS_EVT_INTERRUPT_IDI0"
    Public Const InterruptIdi1Name As String = "ADS_EVT_INTERRUPT_IDI1"
    Public Const InterruptIdi2Name As String = "ADS_EVT_INTERRUPT_IDI2"
    Public Const InterruptIdi3Name As String = "ADS_EVT_INTERRUPT_IDI3"
    Public Const InterruptIdi4Name As String = "ADS_EVT_INTERRUPT_IDI4"
    Public Const InterruptIdi5Name As String = "ADS_EVT_INTERRUPT_IDI5"
    Public Const InterruptIdi6Name As String = "ADS_EVT_INTERRUPT_IDI6"
    Public Const InterruptIdi7Name As String = "ADS_EVT_INTERRUPT_IDI7"
    Public Const InterruptIdi16Name As String = "ADS_EVT_INTERRUPT_IDI16"
    Public Const InterruptIdi17Name As String = "ADS_EVT_INTERRUPT_IDI17"
    ''' <summary>
    ''' Evt3400 has the same value as InterruptIdi0 (13312). Further down, Evt3401 to Evt3407,
    ''' Evt3410 and Evt3411 equal InterruptIdi1 to 7, 16 and 17. A Select Case that lists both
    ''' spellings of one value runs only the first matching Case.
    ''' </summary>
    Public Const Evt3400 As Integer = 13312
    ''' <summary>
    ''' Evt3800 to Evt3805 are 14336 to 14341 (0x3800 to 0x3805), and Evt3810 to Evt3814 are 14352
    ''' to 14356. The values 14342 to 14351 have no constant in this block.
    ''' </summary>
    Public Const Evt3800 As Integer = 14336
    Public Const Evt3801 As Integer = 14337
    Public Const Evt3802 As Integer = 14338
    Public Const Evt3803 As Integer = 14339
    Public Const Evt3804 As Integer = 14340
    Public Const Evt3805 As Integer = 14341
    Public Const Evt3810 As Integer = 14352
    Public Const Evt3811 As Integer = 14353
    Public Const Evt3812 As Integer = 14354
    Public Const Evt3813 As Integer = 14355
    Public Const Evt3814 As Integer = 14356
    ''' <summary>
    ''' Evt3834 = 14388 = 14336 + 0x34 (52) is declared Integer. Its neighbours Evt3833 and Evt3835,
    ''' declared further down, are Decimal.
    ''' </summary>
    Public Const Evt3834 As Integer = 14388
    ''' <summary>
    ''' The FIFO and buffer names for digital input carry no code constant in this class. Their
    ''' relation to the Evt38xx values is not expressed here.
    ''' </summary>
    Public Const FifoOverflowDiName As String = "ADS_EVT_FIFO_OVERFLOW_DI"
    Public Const FifoUnderflowDiName As String = "ADS_EVT_FIFO_UNDERFLOW_DI"
    Public Const Buffer1FullDiName As String = "ADS_EVT_BUFFER1_FULL_DI"
    Public Const Buffer2FullDiName As String = "ADS_EVT_BUFFER2_FULL_DI"

    ''' <summary>
    ''' Six more digital-input name strings. Like the other names, they are free-standing text
    ''' values.
    ''' </summary>
    Public Const DiLoBufReadyName As String = "ADS_EVT_DI_LOBUFREADY"
    Public Const DiHiBufReadyName As String = "ADS_EVT_DI_HIBUFREADY"
    Public Const DiTerminatedName As String = "ADS_EVT_DI_TERMINATED"
    Public Const DiOverrunName As String = "ADS_EVT_DI_OVERRUN"
    Public Const DiPatternMatchName As String = "ADS_EVT_DI_PATTERNMATCH"
    Public Const DiStatusChangeName As String = "ADS_EVT_DI_STATUSCHANGE"

    ''' <summary>
    ''' Evt4800 to Evt4805 are 18432 to 18437, and Evt4810 and Evt4811 are 18448 and 18449. The base
    ''' works out as 0x4800 = 4×4096 + 8×256 = 18432.
    ''' </summary>
    Public Const Evt4800 As Integer = 18432
    Public Const Evt4801 As Integer = 18433
    Public Const Evt4802 As Integer = 18434
    Public Const Evt4803 As Integer = 18435
    Public Const Evt4804 As Integer = 18436
    Public Const Evt4805 As Integer = 18437
    Public Const Evt4810 As Integer = 18448
    Public Const Evt4811 As Integer = 18449
    ''' <summary>
    ''' Digital-output FIFO and buffer names. No code constant here is bound to them.
    ''' </summary>
    Public Const FifoOverflowDoName As String = "ADS_EVT_FIFO_OVERFLOW_DO"
    Public Const FifoUnderflowDoName As String = "ADS_EVT_FIFO_UNDERFLOW_DO"
    Public Const Buffer1EmptyDoName As String = "ADS_EVT_BUFFER1_EMPTY_DO"
    Public Const Buffer2EmptyDoName As String = "ADS_EVT_BUFFER2_EMPTY_DO"

    ''' <summary>
    ''' Four more digital-output names, again unconnected to any numeric member.
    ''' </summary>
    Public Const DoLoBufTransName As String = "ADS_EVT_DO_LOBUFTRANS"
    Public Const DoHiBufTransName As String = "ADS_EVT_DO_HIBUFTRANS"
    Public Const DoTerminatedName As String = "ADS_EVT_DO_TERMINATED"
    Public Const DoUnderrunName As String = "ADS_EVT_DO_UNDERRUN"

    ''' <summary>
    ''' From here to the end of the region every code is Decimal, not Integer. Under Option Strict
    ''' On, passing one where an Integer is required needs CInt or CType. Evt3001 to Evt307F are 127
    ''' values, 12289 to 12415; with Evt3000 they form 128 contiguous codes. For example, Evt303A =
    ''' 12288 + 0x3A (58) = 12346.
    ''' </summary>
    Public Const Evt3001 As Decimal = 12289D
    Public Const Evt3002 As Decimal = 12290D
    Public Const Evt3003 As Decimal = 12291D
    Public Const Evt3004 As Decimal = 12292D
    Public Const Evt3005 As Decimal = 12293D
    Public Const Evt3006 As Decimal = 12294D
    Public Const Evt3007 As Decimal = 12295D
    Public Const Evt3008 As Decimal = 12296D
    Public Const Evt3009 As Decimal = 12297D
    Public Const Evt300A As Decimal = 12298D
    Public Const Evt300B As Decimal = 12299D
    Public Const Evt300C As Decimal = 12300D
    Public Const Evt300D As Decimal = 12301D
    Public Const Evt300E As Decimal = 12302D
    Public Const Evt300F As Decimal = 12303D
    Public Const Evt3010 As Decimal = 12304D
    Public Const Evt3011 As Decimal = 12305D
    Public Const Evt3012 As Decimal = 12306D
    Public Const Evt3013 As Decimal = 12307D
    Public Const Evt3014 As Decimal = 12308D
    Public Const Evt3015 As Decimal = 12309D
    Public Const Evt3016 As Decimal = 12310D
    Public Const Evt3017 As Decimal = 12311D
    Public Const Evt3018 As Decimal = 12312D
    Public Const Evt3019 As Decimal = 12313D
    Public Const Evt301A As Decimal = 12314D
    Public Const Evt301B As Decimal = 12315D
    Public Const Evt301C As Decimal = 12316D
    Public Const Evt301D As Decimal = 12317D
    Public Const Evt301E As Decimal = 12318D
    Public Const Evt301F As Decimal = 12319D
    Public Const Evt3020 As Decimal = 12320D
    Public Const Evt3021 As Decimal = 12321D
    Public Const Evt3022 As Decimal = 12322D
    Public Const Evt3023 As Decimal = 12323D
    Public Const Evt3024 As Decimal = 12324D
    Public Const Evt3025 As Decimal = 12325D
    Public Const Evt3026 As Decimal = 12326D
    Public Const Evt3027 As Decimal = 12327D
    Public Const Evt3028 As Decimal = 12328D
    Public Const Evt3029 As Decimal = 12329D
    Public Const Evt302A As Decimal = 12330D
    Public Const Evt302B As Decimal = 12331D
    Public Const Evt302C As Decimal = 12332D
    Public Const Evt302D As Decimal = 12333D
    Public Const Evt302E As Decimal = 12334D
    Public Const Evt302F As Decimal = 12335D
    Public Const Evt3030 As Decimal = 12336D
    Public Const Evt3031 As Decimal = 12337D
    Public Const Evt3032 As Decimal = 12338D
    Public Const Evt3033 As Decimal = 12339D
    Public Const Evt3034 As Decimal = 12340D
    Public Const Evt3035 As Decimal = 12341D
    Public Const Evt3036 As Decimal = 12342D
    Public Const Evt3037 As Decimal = 12343D
    Public Const Evt3038 As Decimal = 12344D
    Public Const Evt3039 As Decimal = 12345D
    Public Const Evt303A As Decimal = 12346D
    Public Const Evt303B As Decimal = 12347D
    Public Const Evt303C As Decimal = 12348D
    Public Const Evt303D As Decimal = 12349D
    Public Const Evt303E As Decimal = 12350D
    Public Const Evt303F As Decimal = 12351D
    Public Const Evt3040 As Decimal = 12352D
    Public Const Evt3041 As Decimal = 12353D
    Public Const Evt3042 As Decimal = 12354D
    Public Const Evt3043 As Decimal = 12355D
    Public Const Evt3044 As Decimal = 12356D
    Public Const Evt3045 As Decimal = 12357D
    Public Const Evt3046 As Decimal = 12358D
    Public Const Evt3047 As Decimal = 12359D
    Public Const Evt3048 As Decimal = 12360D
    Public Const Evt3049 As Decimal = 12361D
    Public Const Evt304A As Decimal = 12362D
    Public Const Evt304B As Decimal = 12363D
    Public Const Evt304C As Decimal = 12364D
    Public Const Evt304D As Decimal = 12365D
    Public Const Evt304E As Decimal = 12366D
    Public Const Evt304F As Decimal = 12367D
    Public Const Evt3050 As Decimal = 12368D
    Public Const Evt3051 As Decimal = 12369D
    Public Const Evt3052 As Decimal = 12370D
    Public Const Evt3053 As Decimal = 12371D
    Public Const Evt3054 As Decimal = 12372D
    Public Const Evt3055 As Decimal = 12373D
    Public Const Evt3056 As Decimal = 12374D
    Public Const Evt3057 As Decimal = 12375D
    Public Const Evt3058 As Decimal = 12376D
    Public Const Evt3059 As Decimal = 12377D
    Public Const Evt305A As Decimal = 12378D
    Public Const Evt305B As Decimal = 12379D
    Public Const Evt305C As Decimal = 12380D
    Public Const Evt305D As Decimal = 12381D
    Public Const Evt305E As Decimal = 12382D
    Public Const Evt305F As Decimal = 12383D
    Public Const Evt3060 As Decimal = 12384D
    Public Const Evt3061 As Decimal = 12385D
    Public Const Evt3062 As Decimal = 12386D
    Public Const Evt3063 As Decimal = 12387D
    Public Const Evt3064 As Decimal = 12388D
    Public Const Evt3065 As Decimal = 12389D
    Public Const Evt3066 As Decimal = 12390D
    Public Const Evt3067 As Decimal = 12391D
    Public Const Evt3068 As Decimal = 12392D
    Public Const Evt3069 As Decimal = 12393D
    Public Const Evt306A As Decimal = 12394D
    Public Const Evt306B As Decimal = 12395D
    Public Const Evt306C As Decimal = 12396D
    Public Const Evt306D As Decimal = 12397D
    Public Const Evt306E As Decimal = 12398D
    Public Const Evt306F As Decimal = 12399D
    Public Const Evt3070 As Decimal = 12400D
    Public Const Evt3071 As Decimal = 12401D
    Public Const Evt3072 As Decimal = 12402D
    Public Const Evt3073 As Decimal = 12403D
    Public Const Evt3074 As Decimal = 12404D
    Public Const Evt3075 As Decimal = 12405D
    Public Const Evt3076 As Decimal = 12406D
    Public Const Evt3077 As Decimal = 12407D
    Public Const Evt3078 As Decimal = 12408D
    Public Const Evt3079 As Decimal = 12409D
    Public Const Evt307A As Decimal = 12410D
    Public Const Evt307B As Decimal = 12411D
    Public Const Evt307C As Decimal = 12412D
    Public Const Evt307D As Decimal = 12413D
    Public Const Evt307E As Decimal = 12414D
    Public Const Evt307F As Decimal = 12415D
    ''' <summary>
    ''' Evt3401 to Evt347F are 13313 to 13439, 127 values that continue on from Evt3400. For
    ''' example, Evt3410 = 13312 + 16 = 13328, which is the same value as InterruptIdi16.
    ''' </summary>
    Public Const Evt3401 As Decimal = 13313D
    Public Const Evt3402 As Decimal = 13314D
    Public Const Evt3403 As Decimal = 13315D
    Public Const Evt3404 As Decimal = 13316D
    Public Const Evt3405 As Decimal = 13317D
    Public Const Evt3406 As Decimal = 13318D
    Public Const Evt3407 As Decimal = 13319D
    Public Const Evt3408 As Decimal = 13320D
    Public Const Evt3409 As Decimal = 13321D
    Public Const Evt340A As Decimal = 13322D
    Public Const Evt340B As Decimal = 13323D
    Public Const Evt340C As Decimal = 13324D
    Public Const Evt340D As Decimal = 13325D
    Public Const Evt340E As Decimal = 13326D
    Public Const Evt340F As Decimal = 13327D
    Public Const Evt3410 As Decimal = 13328D
    Public Const Evt3411 As Decimal = 13329D
    Public Const Evt3412 As Decimal = 13330D
    Public Const Evt3413 As Decimal = 13331D
    Public Const Evt3414 As Decimal = 13332D
    Public Const Evt3415 As Decimal = 13333D
    Public Const Evt3416 As Decimal = 13334D
    Public Const Evt3417 As Decimal = 13335D
    Public Const Evt3418 As Decimal = 13336D
    Public Const Evt3419 As Decimal = 13337D
    Public Const Evt341A As Decimal = 13338D
    Public Const Evt341B As Decimal = 13339D
    Public Const Evt341C As Decimal = 13340D
    Public Const Evt341D As Decimal = 13341D
    Public Const Evt341E As Decimal = 13342D
    Public Const Evt341F As Decimal = 13343D
    Public Const Evt3420 As Decimal = 13344D
    Public Const Evt3421 As Decimal = 13345D
    Public Const Evt3422 As Decimal = 13346D
    Public Const Evt3423 As Decimal = 13347D
    Public Const Evt3424 As Decimal = 13348D
    Public Const Evt3425 As Decimal = 13349D
    Public Const Evt3426 As Decimal = 13350D
    Public Const Evt3427 As Decimal = 13351D
    Public Const Evt3428 As Decimal = 13352D
    Public Const Evt3429 As Decimal = 13353D
    Public Const Evt342A As Decimal = 13354D
    Public Const Evt342B As Decimal = 13355D
    Public Const Evt342C As Decimal = 13356D
    Public Const Evt342D As Decimal = 13357D
    Public Const Evt342E As Decimal = 13358D
    Public Const Evt342F As Decimal = 13359D
    Public Const Evt3430 As Decimal = 13360D
    Public Const Evt3431 As Decimal = 13361D
    Public Const Evt3432 As Decimal = 13362D
    Public Const Evt3433 As Decimal = 13363D
    Public Const Evt3434 As Decimal = 13364D
    Public Const Evt3435 As Decimal = 13365D
    Public Const Evt3436 As Decimal = 13366D
    Public Const Evt3437 As Decimal = 13367D
    Public Const Evt3438 As Decimal = 13368D
    Public Const Evt3439 As Decimal = 13369D
    Public Const Evt343A As Decimal = 13370D
    Public Const Evt343B As Decimal = 13371D
    Public Const Evt343C As Decimal = 13372D
    Public Const Evt343D As Decimal = 13373D
    Public Const Evt343E As Decimal = 13374D
    Public Const Evt343F As Decimal = 13375D
    Public Const Evt3440 As Decimal = 13376D
    Public Const Evt3441 As Decimal = 13377D
    Public Const Evt3442 As Decimal = 13378D
    Public Const Evt3443 As Decimal = 13379D
    Public Const Evt3444 As Decimal = 13380D
    Public Const Evt3445 As Decimal = 13381D
    Public Const Evt3446 As Decimal = 13382D
    Public Const Evt3447 As Decimal = 13383D
    Public Const Evt3448 As Decimal = 13384D
    Public Const Evt3449 As Decimal = 13385D
    Public Const Evt344A As Decimal = 13386D
    Public Const Evt344B As Decimal = 13387D
    Public Const Evt344C As Decimal = 13388D
    Public Const Evt344D As Decimal = 13389D
    Public Const Evt344E As Decimal = 13390D
    Public Const Evt344F As Decimal = 13391D
    Public Const Evt3450 As Decimal = 13392D
    Public Const Evt3451 As Decimal = 13393D
    Public Const Evt3452 As Decimal = 13394D
    Public Const Evt3453 As Decimal = 13395D
    Public Const Evt3454 As Decimal = 13396D
    Public Const Evt3455 As Decimal = 13397D
    Public Const Evt3456 As Decimal = 13398D
    Public Const Evt3457 As Decimal = 13399D
    Public Const Evt3458 As Decimal = 13400D
    Public Const Evt3459 As Decimal = 13401D
    Public Const Evt345A As Decimal = 13402D
    Public Const Evt345B As Decimal = 13403D
    Public Const Evt345C As Decimal = 13404D
    Public Const Evt345D As Decimal = 13405D
    Public Const Evt345E As Decimal = 13406D
    Public Const Evt345F As Decimal = 13407D
    Public Const Evt3460 As Decimal = 13408D
    Public Const Evt3461 As Decimal = 13409D
    Public Const Evt3462 As Decimal = 13410D
    Public Const Evt3463 As Decimal = 13411D
    Public Const Evt3464 As Decimal = 13412D
    Public Const Evt3465 As Decimal = 13413D
    Public Const Evt3466 As Decimal = 13414D
    Public Const Evt3467 As Decimal = 13415D
    Public Const Evt3468 As Decimal = 13416D
    Public Const Evt3469 As Decimal = 13417D
    Public Const Evt346A As Decimal = 13418D
    Public Const Evt346B As Decimal = 13419D
    Public Const Evt346C As Decimal = 13420D
    Public Const Evt346D As Decimal = 13421D
    Public Const Evt346E As Decimal = 13422D
    Public Const Evt346F As Decimal = 13423D
    Public Const Evt3470 As Decimal = 13424D
    Public Const Evt3471 As Decimal = 13425D
    Public Const Evt3472 As Decimal = 13426D
    Public Const Evt3473 As Decimal = 13427D
    Public Const Evt3474 As Decimal = 13428D
    Public Const Evt3475 As Decimal = 13429D
    Public Const Evt3476 As Decimal = 13430D
    Public Const Evt3477 As Decimal = 13431D
    Public Const Evt3478 As Decimal = 13432D
    Public Const Evt3479 As Decimal = 13433D
    Public Const Evt347A As Decimal = 13434D
    Public Const Evt347B As Decimal = 13435D
    Public Const Evt347C As Decimal = 13436D
    Public Const Evt347D As Decimal = 13437D
    Public Const Evt347E As Decimal = 13438D
    Public Const Evt347F As Decimal = 13439D
    ''' <summary>
    ''' Evt3488, Evt34A0 and Evt34B8 are 13448, 13472 and 13496. These are offsets 0x88 (136), 0xA0
    ''' (160) and 0xB8 (184) from 13312, each 24 apart.
    ''' </summary>
    Public Const Evt3488 As Decimal = 13448D
    Public Const Evt34A0 As Decimal = 13472D
    Public Const Evt34B8 As Decimal = 13496D
    ''' <summary>
    ''' These five codes fill in parts of the 0x3800 block. Evt3820 = 14336 + 0x20 = 14368 and
    ''' Evt3853 = 14336 + 0x53 (83) = 14419. Evt3834, the Integer in the middle of this sequence, is
    ''' declared above.
    ''' </summary>
    Public Const Evt3820 As Decimal = 14368D
    Public Const Evt3833 As Decimal = 14387D
    Public Const Evt3835 As Decimal = 14389D
    Public Const Evt3841 As Decimal = 14401D
    Public Const Evt3853 As Decimal = 14419D

#End Region

#Region "Counter Operation"

    ''' <summary>
    ''' TerminateCntBase = 20480 (0x5000). Evt5001 to Evt5007 below equal this base plus 1 to 7, for
    ''' example 20480 + 3 = 20483 = Evt5003. The base is Integer while those codes are Decimal.
    ''' </summary>
    Public Const TerminateCntBase As Integer = 20480
    ''' <summary>
    ''' Eight names for indices 0 to 7. That matches the count of values from base + 0 through base
    ''' + 7.
    ''' </summary>
    Public Const TerminateCnt0Name As String = "ADS_EVT_TERMINATE_CNT0"
    Public Const TerminateCnt1Name As String = "ADS_EVT_TERMINATE_CNT1"
    Public Const TerminateCnt2Name As String = "ADS_EVT_TERMINATE_CNT2"
    Public Const TerminateCnt3Name As String = "ADS_EVT_TERMINATE_CNT3"
    Public Const TerminateCnt4Name As String = "ADS_EVT_TERMINATE_CNT4"
    Public Const TerminateCnt5Name As String = "ADS_EVT_TERMINATE_CNT5"
    Public Const TerminateCnt6Name As String = "ADS_EVT_TERMINATE_CNT6"
    Public Const TerminateCnt7Name As String = "ADS_EVT_TERMINATE_CNT7"
    ''' <summary>
    ''' OverflowCntBase = 20736 (0x5100), 256 above TerminateCntBase. Each counter base below also
    ''' steps up by 256, through InterruptTimerBase at 21760, giving each group its own 256-value
    ''' block.
    ''' </summary>
    Public Const OverflowCntBase As Integer = 20736
    Public Const OverflowCnt0Name As String = "ADS_EVT_OVERFLOW_CNT0"
    Public Const OverflowCnt1Name As String = "ADS_EVT_OVERFLOW_CNT1"
    Public Const OverflowCnt2Name As String = "ADS_EVT_OVERFLOW_CNT2"
    Public Const OverflowCnt3Name As String = "ADS_EVT_OVERFLOW_CNT3"
    Public Const OverflowCnt4Name As String = "ADS_EVT_OVERFLOW_CNT4"
    Public Const OverflowCnt5Name As String = "ADS_EVT_OVERFLOW_CNT5"
    Public Const OverflowCnt6Name As String = "ADS_EVT_OVERFLOW_CNT6"
    Public Const OverflowCnt7Name As String = "ADS_EVT_OVERFLOW_CNT7"
    ''' <summary>
    ''' UnderflowCntBase = 20992 (0x5200). Evt5201 to Evt5207 = 20993 to 20999 follow the same
    ''' base-plus-index pattern.
    ''' </summary>
    Public Const UnderflowCntBase As Integer = 20992
    Public Const UnderflowCnt0Name As String = "ADS_EVT_UNDERFLOW_CNT0"
    Public Const UnderflowCnt1Name As String = "ADS_EVT_UNDERFLOW_CNT1"
    Public Const UnderflowCnt2Name As String = "ADS_EVT_UNDERFLOW_CNT2"
    Public Const UnderflowCnt3Name As String = "ADS_EVT_UNDERFLOW_CNT3"
    Public Const UnderflowCnt4Name As String = "ADS_EVT_UNDERFLOW_CNT4"
    Public Const UnderflowCnt5Name As String = "ADS_EVT_UNDERFLOW_CNT5"
    Public Const UnderflowCnt6Name As String = "ADS_EVT_UNDERFLOW_CNT6"
    Public Const UnderflowCnt7Name As String = "ADS_EVT_UNDERFLOW_CNT7"
    ''' <summary>
    ''' OverCompareCntBase = 21248 (0x5300). Only indices 0 to 3 are present, as four names and
    ''' Evt5301 to Evt5303, so no constant exists for an index above 3.
    ''' </summary>
    Public Const OverCompareCntBase As Integer = 21248
    Public Const OverCompareCnt0Name As String = "ADS_EVT_OVERCOMPARE_CNT0"
    Public Const OverCompareCnt1Name As String = "ADS_EVT_OVERCOMPARE_CNT1"
    Public Const OverCompareCnt2Name As String = "ADS_EVT_OVERCOMPARE_CNT2"
    Public Const OverCompareCnt3Name As String = "ADS_EVT_OVERCOMPARE_CNT3"
    ''' <summary>
    ''' UnderCompareCntBase = 21504 (0x5400), with the same four-index shape as OverCompare.
    ''' </summary>
    Public Const UnderCompareCntBase As Integer = 21504
    Public Const UnderCompareCnt0Name As String = "ADS_EVT_UNDERCOMPARE_CNT0"
    Public Const UnderCompareCnt1Name As String = "ADS_EVT_UNDERCOMPARE_CNT1"
    Public Const UnderCompareCnt2Name As String = "ADS_EVT_UNDERCOMPARE_CNT2"
    Public Const UnderCompareCnt3Name As String = "ADS_EVT_UNDERCOMPARE_CNT3"

    ''' <summary>
    ''' Evt5500 and InterruptTimerBase are both 21760 (0x5500): two member names for one value. The
    ''' duplicate-Case caveat noted for Evt3400 applies here too.
    ''' </summary>
    Public Const Evt5500 As Integer = 21760
    Public Const InterruptTimerBase As Integer = 21760

    ''' <summary>
    ''' Eight timer names for indices 0 to 7, plus TcTimerName. TcTimerName has no index in its
    ''' name, and no numeric constant in the class refers to it.
    ''' </summary>
    Public Const InterruptTimer0Name As String = "ADS_EVT_INTERRUPT_TIMER0"
    Public Const InterruptTimer1Name As String = "ADS_EVT_INTERRUPT_TIMER1"
    Public Const InterruptTimer2Name As String = "ADS_EVT_INTERRUPT_TIMER2"
    Public Const InterruptTimer3Name As String = "ADS_EVT_INTERRUPT_TIMER3"
    Public Const InterruptTimer4Name As String = "ADS_EVT_INTERRUPT_TIMER4"
    Public Const InterruptTimer5Name As String = "ADS_EVT_INTERRUPT_TIMER5"
    Public Const InterruptTimer6Name As String = "ADS_EVT_INTERRUPT_TIMER6"
    Public Const InterruptTimer7Name As String = "ADS_EVT_INTERRUPT_TIMER7"
    Public Const TcTimerName As String = "ADS_EVT_TC_TIMER"
    ''' <summary>
    ''' IndexCntBase = 22528 (0x5800), which is 768 above InterruptTimerBase rather than 256. No
    ''' base is declared for 0x5600 or 0x5700.
    ''' </summary>
    Public Const IndexCntBase As Integer = 22528
    Public Const IndexCnt0Name As String = "ADS_EVT_INDEX_CNT0"
    Public Const IndexCnt1Name As String = "ADS_EVT_INDEX_CNT1"
    Public Const IndexCnt2Name As String = "ADS_EVT_INDEX_CNT2"
    Public Const IndexCnt3Name As String = "ADS_EVT_INDEX_CNT3"

    ''' <summary>
    ''' Each Decimal code below equals one of the counter bases plus an index. For example, Evt5205
    ''' = UnderflowCntBase + 5 = 20997, and Evt5303 = OverCompareCntBase + 3 = 21251. Comparing an
    ''' Integer sum such as base + index against these Decimal constants widens the Integer to
    ''' Decimal.
    ''' </summary>
    Public Const Evt5001 As Decimal = 20481D
    Public Const Evt5002 As Decimal = 20482D
    Public Const Evt5003 As Decimal = 20483D
    Public Const Evt5004 As Decimal = 20484D
    Public Const Evt5005 As Decimal = 20485D
    Public Const Evt5006 As Decimal = 20486D
    Public Const Evt5007 As Decimal = 20487D
    Public Const Evt5101 As Decimal = 20737D
    Public Const Evt5102 As Decimal = 20738D
    Public Const Evt5103 As Decimal = 20739D
    Public Const Evt5104 As Decimal = 20740D
    Public Const Evt5105 As Decimal = 20741D
    Public Const Evt5106 As Decimal = 20742D
    Public Const Evt5107 As Decimal = 20743D
    Public Const Evt5201 As Decimal = 20993D
    Public Const Evt5202 As Decimal = 20994D
    Public Const Evt5203 As Decimal = 20995D
    Public Const Evt5204 As Decimal = 20996D
    Public Const Evt5205 As Decimal = 20997D
    Public Const Evt5206 As Decimal = 20998D
    Public Const Evt5207 As Decimal = 20999D
    Public Const Evt5301 As Decimal = 21249D
    Public Const Evt5302 As Decimal = 21250D
    Public Const Evt5303 As Decimal = 21251D
    Public Const Evt5401 As Decimal = 21505D
    Public Const Evt5402 As Decimal = 21506D
    Public Const Evt5403 As Decimal = 21507D
    ''' <summary>
    ''' Evt5501 to Evt5507 are InterruptTimerBase + 1 to 7, that is 21761 to 21767.
    ''' </summary>
    Public Const Evt5501 As Decimal = 21761D
    Public Const Evt5502 As Decimal = 21762D
    Public Const Evt5503 As Decimal = 21763D
    Public Const Evt5504 As Decimal = 21764D
    Public Const Evt5505 As Decimal = 21765D
    Public Const Evt5506 As Decimal = 21766D
    Public Const Evt5507 As Decimal = 21767D
    ''' <summary>
    ''' Evt5801 to Evt5803 are IndexCntBase + 1 to 3, that is 22529 to 22531. Evt5803 is the highest
    ''' event code in the class.
    ''' </summary>
    Public Const Evt5801 As Decimal = 22529D
    Public Const Evt5802 As Decimal = 22530D
    Public Const Evt5803 As Decimal = 22531D

#End Region

    ''' <summary>
    ''' MaxGroupCode is one below ReservedHigh. Every event code declared above, up to 22531, is
    ''' well under it.
    ''' </summary>
    Public Const MaxGroupCode As Integer = 65534

End Class
