Imports ObriNix

''' <summary>
''' TM/TC frames and the joining of multi-part telemetries, through CTMTC and CMultiPack (no devices).
''' </summary>
Public Class TelegramTests

    ' A TM part (0D INIT, 0F MIDDLE, 0E END) built by CreateTM, with the multipack sequence in byte 1.
    Private Shared Function Part(id As Byte, sequence As Byte, ParamArray data() As Byte) As Byte()
        Dim tm() As Byte = Nothing
        Assert.True(CTMTC.CreateTM(tm, &H1005, &HFFFD, &H65, Now, 0, 0, data))
        tm(0) = id : tm(1) = sequence : tm(tm.Length - 1) = 0
        tm(tm.Length - 1) = CTMTC.CalculateCRC(tm, tm.Length)
        Return tm
    End Function

    <Fact>
    Public Sub MultiPack_JoinsItsPartsData_AndJoinsAgainAfterARefusedEnd()
        Dim multi As New CMultiPack, data() As Byte = Nothing
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_INIT, Part(&HD, 1, 1, 2))
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE, Part(&HF, 2, 3))
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_END, Part(&HE, 3, 4, 5))
        Assert.True(multi.IsComplete AndAlso multi.NotInError)
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, CTMTC.TMTC_ValidateProcessTM(&H65, multi.TotalArray, data))
        Assert.Equal(New Byte() {1, 2, 3, 4, 5}, data)

        ' An END whose sequence byte is 44h (an M-Bus id) and whose data byte was corrupted is refused ...
        Dim bad() As Byte = Part(&HE, &H44, 6)
        bad(18) = 7
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_INIT, Part(&HD, &H43, 1))
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_END, bad)
        Assert.False(multi.NotInError)
        ' ... and the next message is joined all the same.
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_INIT, Part(&HD, 1, 8))
        multi.AddPkt(CTMTC.e_TMTC_COMMAND_ID.TM_END, Part(&HE, 2, 9))
        Assert.True(multi.NotInError)
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, CTMTC.TMTC_ValidateProcessTM(&H65, multi.TotalArray, data))
        Assert.Equal(New Byte() {8, 9}, data)
    End Sub

    <Fact>
    Public Sub TmFrames_AreBuiltPastTheSixteenBitCounter_WhichReadsBackLowByteFirst()
        Dim boxes As New List(Of String), tm() As Byte = Nothing
        ' 65536 frames take the shared counter once round, past 65535, wherever it stood.
        Assert.True(DeviceFixture.ClosingMessageBoxes(Function() Enumerable.Range(0, 65536).All(Function(i) CTMTC.CreateTM(tm, &H1005, &HFFFD, &H13, Now)), boxes), String.Join("|", boxes))
        Dim sequence As UShort, typeSubtype As Byte
        tm(1) = &H34 : tm(2) = &H12                                     ' counter 1234h as CreateTM writes it
        Assert.True(CTMTC.GetTM_SrcTCInfo(tm, sequence, typeSubtype))
        Assert.Equal(&H1234US, sequence)
        Assert.Equal(CByte(&H13), typeSubtype)
    End Sub

End Class
