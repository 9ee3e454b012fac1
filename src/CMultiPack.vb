''' <summary>
''' Reassembles one telemetry message that arrives split into an INIT packet, any number of MIDDLE
''' packets and an END packet, producing a single TM packet. AddPkt is the only entry point. It
''' validates each packet with checkPkt, uses CheckSequence to confirm the sequence byte follows the
''' previous part, and stores the parts in m_Multipack under keys 1, 2, 3 in arrival order. On END,
''' MakeTotalArray joins the parts, rewrites the header and appends a new CRC, then the set is
''' dropped so a new INIT can start. Callers read IsComplete, NotInError and TotalArray after each
''' call.
''' </summary>
Public Class CMultiPack
#Region " Variables "
    Private m_Finish As Boolean = False
    ''' <summary>
    ''' Holds the joined packet. Only a successful END sets it, and the next AddPkt call of any of
    ''' the three types clears it again.
    ''' </summary>
    Private m_TotalRx As Byte()
    ''' <summary>
    ''' Any rejected packet sets this flag, and only an INIT clears it, so one bad part marks the
    ''' whole message until the next INIT.
    ''' </summary>
    Private m_Error As Boolean
    Private m_stSN As String
    Private Structure stPacket
        Dim Type As CTMTC.e_TMTC_COMMAND_ID
        Dim Sequence As Integer
        Dim Content As Byte()
    End Structure
    ''' <summary>
    ''' Nothing between messages. A valid INIT creates it and any END drops it, but a failed MIDDLE
    ''' leaves it in place.
    ''' </summary>
    Private m_Multipack As Dictionary(Of Byte, stPacket) = Nothing
#End Region

    ''' <summary>
    ''' Keys run 1 to Count, so the entry at key Count is the last part stored. The new sequence
    ''' must be exactly one above it, for example 6 after 5. With no INIT stored this fails, so a
    ''' MIDDLE or END without an INIT is rejected.
    ''' </summary>
    Private Function CheckSequence(ByVal iSeq As Integer) As Boolean
        If IsNothing(m_Multipack) = True Then
            Return False
        End If
        If m_Multipack.Count < 1 Then
            Return False
        End If
        If m_Multipack.Item(CByte(m_Multipack.Count)).Sequence <> (iSeq - 1) Then
            Return False
        End If

        Return True
    End Function

    Private Function checkPkt(ByVal Content As Byte()) As Boolean
        ' A packet must be at least 4 bytes, carry its own total length in byte 3 and pass the
        ' checksum over all its bytes. A 20-byte packet needs 20 in byte 3, so a packet longer
        ' than 255 bytes never passes.
        If Content Is Nothing OrElse Content.Length < 4 Then
            Return False
        End If

        If Content.Length <> Content(3) Then
            Return False
        End If

        If Not CTMTC.TMTC_VerifyChecksum(Content, Content.Length) Then
            Return False
        End If

        Return True
    End Function

    Public Sub AddPkt(ByVal Type As CTMTC.e_TMTC_COMMAND_ID, ByVal Content As Byte())
        Dim stPkt As stPacket

        Dim sequence As Byte

        ' Byte 1 holds the sequence. For a packet of 0 or 1 bytes it stays 0, and checkPkt then
        ' rejects the packet.
        If Content IsNot Nothing AndAlso Content.Length > 1 Then
            sequence = Content(1)
        End If

        Select Case Type
            Case CTMTC.e_TMTC_COMMAND_ID.TM_INIT


                m_Finish = False
                m_TotalRx = Nothing
                m_Error = False

                ' A second INIT while a set is open is rejected, and the open set is kept until an
                ' END drops it.
                If IsNothing(m_Multipack) = False Then
                    ' Error first message already received
                    m_Error = True
                    Exit Sub
                End If

                If checkPkt(Content) = False Then
                    ' Error first message inconsistency
                    m_Error = True
                    Exit Sub
                End If

                stPkt = New stPacket
                m_Multipack = New Dictionary(Of Byte, stPacket)

                ' The INIT part is stored whole, header and checksum included, so its header
                ' becomes the header of the joined packet.
                stPkt.Content = Content
                stPkt.Sequence = sequence
                stPkt.Type = CTMTC.e_TMTC_COMMAND_ID.TM_INIT

                m_Multipack.Add(1, stPkt)

            Case CTMTC.e_TMTC_COMMAND_ID.TM_END

                ' IsComplete becomes true as soon as an END arrives, even when the checks below
                ' fail, so callers must also read NotInError.
                m_Finish = True
                m_TotalRx = Nothing

                If CheckSequence(sequence) = False Then
                    ' Check Sequence
                    m_Multipack = Nothing
                    m_Error = True
                    Exit Sub
                End If

                If checkPkt(Content) = False Then
                    ' Error last message inconsistency
                    m_Multipack = Nothing
                    m_Error = True
                    Exit Sub
                End If

                If Content.Length < CTMTC.TM_HEADERSIZE Then
                    ' Error last message inconsistency
                    m_Multipack = Nothing
                    m_Error = True
                    Exit Sub
                End If

                stPkt = New stPacket
                ' Keeps the data between the 18-byte header and the checksum, which MakeTotalArray
                ' writes anew. A 30-byte packet gives an 11-byte part, and a packet of exactly 19
                ' bytes gives an empty part.
                ReDim stPkt.Content(Content.Length - 20)
                Array.Copy(Content, 18, stPkt.Content, 0, Content.Length - CTMTC.TM_HEADERSIZE)
                stPkt.Sequence = sequence
                stPkt.Type = CTMTC.e_TMTC_COMMAND_ID.TM_END

                m_Multipack.Add(CByte(m_Multipack.Count + 1), stPkt)

                MakeTotalArray()

                ' Dropping the set lets the next INIT be accepted.
                m_Multipack = Nothing

            Case CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE

                m_Finish = False
                m_TotalRx = Nothing

                If CheckSequence(sequence) = False Then
                    ' Check Sequence
                    m_Error = True
                    Exit Sub
                End If

                If checkPkt(Content) = False Then
                    ' Error last message inconsistency
                    m_Error = True
                    Exit Sub
                End If

                If Content.Length < 18 Then
                    ' Error last message inconsistency
                    m_Error = True
                    Exit Sub
                End If

                stPkt = New stPacket
                ' The 18-byte header is cut off and the rest is kept with its checksum. A 30-byte
                ' packet gives 12 bytes, and MakeTotalArray overwrites the last of them with the
                ' next part.
                ReDim stPkt.Content(Content.Length - 19)
                Array.ConstrainedCopy(Content, 18, stPkt.Content, 0, Content.Length - 18)
                stPkt.Sequence = sequence
                stPkt.Type = CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE

                m_Multipack.Add(CByte(m_Multipack.Count + 1), stPkt)

        End Select

    End Sub

    Private Sub MakeTotalArray()
        ' make checksum controls
        Dim i, partLength As Integer
        Dim offset As Integer = 0

        m_TotalRx = Nothing

        ' Parts are joined in key order, so the INIT header comes first and the END part last.
        For i = 1 To m_Multipack.Count Step 1
            partLength = m_Multipack(CByte(i)).Content.Length
            ReDim Preserve m_TotalRx(offset + partLength - 1)
            Array.ConstrainedCopy(m_Multipack(CByte(i)).Content, 0, m_TotalRx, offset, partLength)
            ' The next part starts on the last byte copied so far, the checksum that ends the INIT
            ' and each MIDDLE part, and overwrites it. An INIT of 20 bytes plus a 10-byte part gives
            ' 29 bytes, not 30.
            offset = m_TotalRx.Length - 1
        Next

        ' The total must hold a header and leave room for one more byte whose length still fits
        ' byte 3. A total of 254 bytes passes and grows to 255, while 255 bytes are rejected.
        If m_TotalRx Is Nothing OrElse m_TotalRx.Length < 4 OrElse m_TotalRx.Length + 1 > Byte.MaxValue Then
            m_TotalRx = Nothing
            m_Error = True
            Exit Sub
        End If

        ' Header byte 0 is overwritten with the TM id. Byte 3 becomes the final length, one
        ' more than now, which matches the rule checkPkt enforces.
        m_TotalRx(0) = CTMTC.e_TMTC_COMMAND_ID.TM
        ' aggiungo la lunghezza dopo
        m_TotalRx(3) = CType(m_TotalRx.Length + 1, Byte)
        ' With 35 joined bytes, byte 3 becomes 36, the array grows to 36 and the CRC computed over
        ' it is stored at index 35.
        ReDim Preserve m_TotalRx(m_TotalRx(3) - 1)
        m_TotalRx(m_TotalRx.Length - 1) = CTMTC.CalculateCRC(m_TotalRx, m_TotalRx.Length)

    End Sub

    Public ReadOnly Property NotInError As Boolean
        Get
            Return m_Error = False
        End Get
    End Property

    Public ReadOnly Property IsComplete As Boolean
        Get
            Return m_Finish = True
        End Get
    End Property

    ''' <summary>
    ''' Nothing until an END joins a message. Read it right after that call, since the next AddPkt
    ''' clears it.
    ''' </summary>
    Public ReadOnly Property TotalArray As Byte()
        Get
            Return m_TotalRx
        End Get
    End Property


    Public Sub New()
        m_Finish = False
        m_Multipack = Nothing
    End Sub
    ''' <summary>
    ''' Stored for callers; no method of this class reads it.
    ''' </summary>
    Public Property SN() As String
        Get
            Return m_stSN
        End Get
        Set(ByVal value As String)
            m_stSN = value
        End Set
    End Property

End Class
