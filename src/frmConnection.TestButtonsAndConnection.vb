' Gives the connection form its hand-test controls and its connection lifecycle, all working
' through the shared m_CInterface object. tsbuttOpenConnection opens a connection first: it
' records the chosen interface, copies the serial settings into m_CInterface, saves the choice to
' the registry and opens the port, and the close and refresh buttons follow it. Most test handlers
' follow one pattern: parse a text box, confirm through BITxxRMIsOpen or WSL868IsOpen that the
' right device object is usable, make one read or write call, then show the value, "ERR" or a
' message. A timer redraws the status bar from m_CInterface, and the interface radio buttons
' preset the handshake text.
#Region "Imports"

Imports System.Data.SqlClient

Imports SEUTILS
Imports SEUTILS.CRegistry
Imports SEUTILS.CSEFile
Imports System.Runtime.InteropServices
Imports System.IO.Ports

#End Region

Partial Public Class frmConnection
    Inherits System.Windows.Forms.Form

    '****************************************************************************************************
    '
    ' This File Is Part Of The frmConnection Windows Form
    '
    '****************************************************************************************************


#Region "Test Form Buttons"

    Private Sub buttReadDestAddress_Click(ByVal sender As System.Object, _
                                          ByVal e As System.EventArgs) Handles buttReadDestAddress.Click

        Dim nDestAddr As System.UInt64

        Try

            ' Reads the XBEE module's 64-bit destination address, with a timeout argument of 1000.
            ' On success the address is shown as 16 zero-padded hex digits, so 0x13A200 appears as
            ' 0x000000000013A200, a form the write button accepts back.
            If m_CInterface.XBEEInterface.XBEE_GetDestinationLongAddress(nDestAddr, 1000) Then
                txtDestinationAddress.Text = "0x" + nDestAddr.ToString("X16")
            Else
                MessageBox.Show("Xbee error executing XBEE_GET_Destination_Address")
            End If

        Catch ex As Exception
            ' Exceptions do not open a message box here. They go to the form's console through
            ' ConsoleMessage, so the click ends quietly and the box keeps whatever it held.
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    Private Sub buttWriteDestAddress_Click(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles buttWriteDestAddress.Click

        Dim nDestAddress As System.UInt64

        Try

            ' The pattern allows only hex digits after an optional prefix. "13A2" and "0x13A2"
            ' both pass and both give 0x13A2, while an empty box, embedded spaces or a bare "0x"
            ' fail and get the format message.
            If System.Text.RegularExpressions.Regex.IsMatch(txtDestinationAddress.Text, "^(0[xX])?[0-9A-Fa-f]+$") Then
                ' Base 16 conversion accepts an optional "0x" prefix, so text written by the read
                ' button can be written back unchanged. Text that is not hex gets the format
                ' message below; hex that does not fit in 64 bits makes Convert throw, and the
                ' Catch below sends the message to the console.
                nDestAddress = Convert.ToUInt64(txtDestinationAddress.Text, 16)
            Else
                MessageBox.Show("Invalid 64bit Destination Address format", "Write Dest Address")
                Exit Sub
            End If

            ' On a False return only a message is shown and the box keeps the typed text. Nothing
            ' is read back to confirm the value the module now holds.
            If Not m_CInterface.XBEEInterface.XBEE_SetDestinationLongAddress(nDestAddress, 1000) Then
                MessageBox.Show("Write a valid 64bit Destination Address in Hex format", "Write Dest Address")
            End If

        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Reads PAN ID, channel and the module's own 16-bit address through the generic
    ''' m_CInterface.GET_NetworkInfo rather than a device object, so no BITxxRMIsOpen guard is
    ''' applied.
    ''' </summary>
    Private Sub buttReadbitNetInfo_Click(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs)

        Dim nCHannel As Byte
        Dim nMyAddress As UInt16
        Dim nPanID As UInt16

        ' The three boxes are blanked before the call. After a False return or an exception they
        ' stay empty instead of showing values from an earlier read.
        Cursor.Current = Cursors.WaitCursor
        Me.txtMyAddr.Text = ""
        Me.txtPanID.Text = ""
        Me.txtCH.Text = ""

        Try


            ' The timeout argument here is 5000, against 1000 in most handlers. Values are shown
            ' as fixed-width hex: a PAN of 0x1234 stays 0x1234, channel 12 becomes 0x0C and
            ' address 5 becomes 0x0005.
            If m_CInterface.GET_NetworkInfo(nPanID, nCHannel, nMyAddress, 5000) Then
                txtMyAddr.Text = "0x" + nMyAddress.ToString("X4")
                txtPanID.Text = "0x" + nPanID.ToString("X4")
                txtCH.Text = "0x" + nCHannel.ToString("X2")
            End If

        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        Finally
            ' The Finally block restores the normal cursor on success, on a False return and on an
            ' exception alike.
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button4.Click

        Dim sATReply As String

        sATReply = ""
        ' The typed AT command is sent as it stands. On success the reply replaces TextBox5's
        ' contents and a CRLF is appended. On failure TextBox5 keeps its old text and no message
        ' appears. This handler has no Try, so an exception from the call is not caught here.
        If m_CInterface.SendATcmdWaitResponse(Me.TextBox4.Text, sATReply, 1000, False, "") Then
            Me.TextBox5.Text = sATReply
            Me.TextBox5.Text += vbCrLf
        End If

    End Sub

    Private Sub SetATCmdDelay_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles SetATCmdDelay.Click


        ' Copies the checkbox state and the delay onto the BITxxRM object only when one exists;
        ' otherwise it shows the same text BITxxRMIsOpen would show.
        If Not IsNothing(m_CInterface.BITxxRMInterface) Then
            m_CInterface.BITxxRMInterface.boATcmdWithCharDelay = Me.chkBITxxRMEnableATcmdCharDelay.Checked
            ' Val reads the leading number and CInt rounds it. "20" gives 20, "2.6" gives 3, and
            ' text with no leading number, such as "abc" or an empty box, gives 0.
            m_CInterface.BITxxRMInterface.iATCmdWithCharDelay = CInt(Val(Me.txtBITxxRM_CharDelayMS.Text))
        Else
            MessageBox.Show("BITxxRMInterface is not open", "SetATCmdDelay")
        End If

    End Sub


    Private Sub Button5_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button5.Click

        Dim nRFPowerLevel As Byte

        ' The guard shows its own message and returns False when no BITxxRM object exists, so the
        ' handler just leaves.
        If Not BITxxRMIsOpen() Then Exit Sub

        ' A failed read writes "ERR" into the power box rather than opening a message box. That is
        ' the convention all the BITxxRM read and write handlers share.
        If (m_CInterface.BITxxRMInterface.Read_PowerLevel(nRFPowerLevel, False, 1000)) Then
            txtBITxxRMPowerLevel.Text = nRFPowerLevel.ToString
        Else
            txtBITxxRMPowerLevel.Text = "ERR"
        End If

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button6.Click

        Dim nNewRFPowerLevel As Byte

        ' The input is parsed before the open check, so bad text gets its message even when no
        ' BITxxRM object exists.
        If Not CUtils.ConvertStringToByteValue(txtBITxxRMPowerLevel.Text, nNewRFPowerLevel) Then
            MessageBox.Show("Bad Power Level Value")
            Exit Sub
        End If

        If Not BITxxRMIsOpen() Then Exit Sub

        ' On success the box is rewritten with the parsed byte in decimal, so it shows exactly
        ' what was sent.
        If m_CInterface.BITxxRMInterface.Write_PowerLevel(nNewRFPowerLevel, False, 1000) Then
            txtBITxxRMPowerLevel.Text = nNewRFPowerLevel.ToString
        Else
            txtBITxxRMPowerLevel.Text = "ERR"
        End If
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button8.Click

        Dim nPktLen As Byte

        If Not BITxxRMIsOpen() Then Exit Sub

        ' The packet length is read into TextBox6, the same box Button7 writes from, so a value
        ' can be read, edited and written back.
        If (m_CInterface.BITxxRMInterface.Read_PacketLength(nPktLen, False, 1000)) Then
            Me.TextBox6.Text = nPktLen.ToString
        Else
            Me.TextBox6.Text = "ERR"
        End If


    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button7.Click

        Dim nNewPacketlength As Byte

        ' The parse failure reuses the power-level wording although this box holds the packet
        ' length.
        If Not CUtils.ConvertStringToByteValue(Me.TextBox6.Text, nNewPacketlength) Then
            MessageBox.Show("Bad Power Level Value")
            Exit Sub
        End If

        If Not BITxxRMIsOpen() Then Exit Sub

        If m_CInterface.BITxxRMInterface.Write_PacketLength(nNewPacketlength, False, 1000) Then
            Me.TextBox6.Text = nNewPacketlength.ToString
        Else
            TextBox6.Text = "ERR"
        End If
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button17.Click


        Dim nRFConfig As Byte


        If Not BITxxRMIsOpen() Then Exit Sub

        ' The RF configuration byte is shown in decimal in TextBox12, which Button16 parses for
        ' writing.
        If (m_CInterface.BITxxRMInterface.Read_RFConfig(nRFConfig, False, 1000)) Then
            Me.TextBox12.Text = nRFConfig.ToString
        Else
            TextBox12.Text = "ERR"
        End If


    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button16.Click

        Dim nNewRFConfig As Byte

        ' The parse failure shows the RF channel wording for the configuration byte.
        If Not CUtils.ConvertStringToByteValue(Me.TextBox12.Text, nNewRFConfig) Then
            MessageBox.Show("Bad RF Channel Value")
            Exit Sub
        End If

        If Not BITxxRMIsOpen() Then Exit Sub

        ' On success TextBox12 is set to the byte just written. On failure it shows "ERR".
        If m_CInterface.BITxxRMInterface.Write_RFConfig(nNewRFConfig, False, 1000) Then
            Me.TextBox12.Text = nNewRFConfig.ToString
        Else
            Me.TextBox12.Text = "ERR"
        End If
    End Sub

    Private Sub Button19_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button19.Click


        Dim nTimeoutCode As Byte


        If Not BITxxRMIsOpen() Then Exit Sub

        ' The timeout code is read as one byte and shown in decimal in TextBox13, the box Button18
        ' writes from.
        If (m_CInterface.BITxxRMInterface.Read_Timeout(nTimeoutCode, False, 1000)) Then
            Me.TextBox13.Text = nTimeoutCode.ToString
        Else
            TextBox13.Text = "ERR"
        End If


    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button18.Click

        Dim nNewTimeoutCode As Byte

        ' TextBox13 must parse as a byte before anything is sent.
        If Not CUtils.ConvertStringToByteValue(Me.TextBox13.Text, nNewTimeoutCode) Then
            MessageBox.Show("Bad RF Channel Value")
            Exit Sub
        End If

        If Not BITxxRMIsOpen() Then Exit Sub

        If m_CInterface.BITxxRMInterface.Write_Timeout(nNewTimeoutCode, False, 1000) Then
            Me.TextBox13.Text = nNewTimeoutCode.ToString
        Else
            Me.TextBox13.Text = "ERR"
        End If
    End Sub


    Private Sub Button21_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button21.Click


        Dim nCCACode As Byte


        If Not BITxxRMIsOpen() Then Exit Sub

        ' The CCA code is read as one byte into TextBox14, the box Button20 writes from.
        If (m_CInterface.BITxxRMInterface.Read_CCA(nCCACode, False, 1000)) Then
            Me.TextBox14.Text = nCCACode.ToString
        Else
            TextBox14.Text = "ERR"
        End If


    End Sub

    Private Sub Button20_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button20.Click

        Dim nNewCCACode As Byte

        ' TextBox14 must parse as a byte before the open check and the write.
        If Not CUtils.ConvertStringToByteValue(Me.TextBox14.Text, nNewCCACode) Then
            MessageBox.Show("Bad CCA Value")
            Exit Sub
        End If

        If Not BITxxRMIsOpen() Then Exit Sub

        If m_CInterface.BITxxRMInterface.Write_CCA(nNewCCACode, False, 1000) Then
            Me.TextBox14.Text = nNewCCACode.ToString
        Else
            Me.TextBox14.Text = "ERR"
        End If
    End Sub

    Private Sub Button23_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button23.Click


        Dim sConfiguration As String


        sConfiguration = ""
        If Not BITxxRMIsOpen() Then Exit Sub

        ' The configuration text replaces TextBox5's contents, the same box that shows AT command
        ' replies. Button2 clears it.
        If (m_CInterface.BITxxRMInterface.Read_Config(sConfiguration, False, 1000)) Then
            Me.TextBox5.Text = sConfiguration
        Else
            Me.TextBox5.Text = "ERR"
        End If

    End Sub


    Private Sub Button22_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button22.Click

        Dim sNewConfiguration As String


        sNewConfiguration = Me.TextBox15.Text
        If Not BITxxRMIsOpen() Then Exit Sub

        ' Only the texts SET and RST are sent. Any other text, including an empty box, sends
        ' nothing and shows no message.
        If (sNewConfiguration = "SET") Then
            If Not m_CInterface.BITxxRMInterface.Write_Config("SET", False, 1000) Then
                MessageBox.Show("Write Config Failed")
            End If

        ElseIf (sNewConfiguration = "RST") Then
            If Not m_CInterface.BITxxRMInterface.Write_Config("RST", False, 1000) Then
                MessageBox.Show("Write Config Failed")
            End If

        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button2.Click

        ' Clears TextBox5, the shared output box for AT replies and configuration reads.
        Me.TextBox5.Text = ""

    End Sub


    Private Sub buttWriteBITNetInfo_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs)


        Dim nCHannel As Byte
        Dim nMyAddress As UInt16
        Dim nPanID As UInt16
        ' The function name is used only as the title of the validation message boxes.
        Dim sMyFunctionName As String = "buttWriteBITNetInfo_Click"

        ' PAN, channel and MY address are checked in that order, and the first bad one stops the
        ' handler. Nothing is sent unless all three parse. PAN and MY go through the node-id
        ' parser, the channel through the byte parser.
        If Not CUtils.ConvertString2NodeId(txtPanID.Text, nPanID) Then
            MessageBox.Show("Invalid Network Address Value", sMyFunctionName)
            Exit Sub
        End If

        If Not CUtils.ConvertStringToByteValue(txtCH.Text, nCHannel) Then
            MessageBox.Show("Invalid Channel Value", sMyFunctionName)
            Exit Sub
        End If

        If Not CUtils.ConvertString2NodeId(txtMyAddr.Text, nMyAddress) Then
            MessageBox.Show("Invalid MY Address Value", sMyFunctionName)
            Exit Sub
        End If

        ' After a successful set, the boxes are refilled from m_CInterface's SourceAddr,
        ' CurrentPanID and CurrentChannel rather than from the typed text. They therefore show the
        ' values the interface object holds after the call.
        If m_CInterface.SET_NetworkInfo(nPanID, nCHannel, nMyAddress, 5000) Then
            txtMyAddr.Text = "0x" + m_CInterface.SourceAddr.ToString("X4")
            txtPanID.Text = "0x" + m_CInterface.CurrentPanID.ToString("X4")
            txtCH.Text = "0x" + m_CInterface.CurrentChannel.ToString("X2")
        Else
            MessageBox.Show("Error Setting BITxxRM NetworkInfo", "buttWritebitNetInfo_Click")
        End If

   End Sub

    Private Sub buttBITxxRMWriteFlash_Click(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs)


        Try
            ' WriteFlash goes through the generic m_CInterface with no device guard. A False
            ' return gets a message box, and an exception goes to the console.
            If Not m_CInterface.WriteFlash() Then
                MessageBox.Show("Cannot Execute WriteFlash Request", "Comunication Error")
            End If

        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    Private Sub Button25_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button25.Click

        Dim nDestinationAddress As UInt16


        If Not BITxxRMIsOpen() Then Exit Sub

        ' The BITxxRM destination address is 16-bit, unlike the XBEE one, and is shown as four hex
        ' digits: 0x00FF for 255.
        If (m_CInterface.BITxxRMInterface.Read_DestinationAddress(nDestinationAddress, False, 1000)) Then
            Me.TextBox16.Text = "0x" + nDestinationAddress.ToString("X4")
        Else
            Me.TextBox16.Text = "ERR"
        End If

    End Sub

    Private Sub Button24_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button24.Click


        Dim nNewDestAddress As UInt16

        ' The box is parsed with the UInt16 converter. On success it is redisplayed in decimal, so
        ' an address read as 0x00FF and written back appears as 255.
        If Not CUtils.ConvertString2Uint16(Me.TextBox16.Text, nNewDestAddress) Then
            MessageBox.Show("Bad Destination Address Value")
            Exit Sub
        End If

        If Not BITxxRMIsOpen() Then Exit Sub

        If m_CInterface.BITxxRMInterface.Write_DestinationAddress(nNewDestAddress, False, 1000) Then
            TextBox16.Text = nNewDestAddress.ToString
        Else
            TextBox16.Text = "ERR"
        End If

    End Sub

    Private Sub Button26_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles Button26.Click


        Dim nDestNodeID As UInt16
        Dim abDataBuffer() As Byte = Nothing
        Dim sMyFunctionName As String = "Send RAW Packet"

        ' The payload bytes and the destination node are both parsed before the connection check.
        ' A bad value in either box stops the handler with its own message.
        If Not CUtils.ConvertStringToByteArray(txtWSL868HexString.Text, abDataBuffer) Then
            MessageBox.Show("Invaid Hex Packet", sMyFunctionName)
            Exit Sub
        End If

        If Not CUtils.ConvertString2NodeId(txtDestNodeID.Text, nDestNodeID) Then
            MessageBox.Show("Invalid Destination NodeID", sMyFunctionName)
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        ' FrameMode is set to NORMAL before every send, whatever mode it held, and the packet goes
        ' out as an APPL_TX_FRAME.
        m_CInterface.WSL868Interface.FrameMode = CWSL868CommPort.e_WSL868_FRAME_MODE.NORMAL
        If Not m_CInterface.WSL868Interface.SendDataPacket(CWSL868CommPort.e_WSL868_APID.APPL_TX_FRAME, nDestNodeID, abDataBuffer, False, False) Then

            MessageBox.Show("Errors during send Packet", sMyFunctionName)
            Exit Sub
        End If

    End Sub

    Private Sub Button38_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button38.Click

        Dim nPacketLen As Byte

        If Not WSL868IsOpen() Then Exit Sub

        ' Unlike the BITxxRM handlers, the WSL868 handlers show a message box on failure and leave
        ' the target box unchanged instead of writing "ERR".
        If Not (m_CInterface.WSL868Interface.WSL868_GetPacketLength(nPacketLen, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        Me.txtWSL868_PacketLength.Text = nPacketLen.ToString


    End Sub

    Private Sub Button30_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Button30.Click
        Dim nPanId As Byte
        Dim nChannel As Byte
        Dim nMyAddress As UInt16

        If Not WSL868IsOpen() Then Exit Sub

        ' The WSL868 PAN ID is a single byte shown as two hex digits, while the own address is
        ' 16-bit: for example PAN 0x0A, channel 0x05, address 0x0102.
        If Not (m_CInterface.WSL868Interface.WSL868_GetNetworkInfo(nPanId, nChannel, nMyAddress, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Device network Infos")
            Exit Sub
        End If

        Me.txtWSL868_PanId.Text = "0x" + nPanId.ToString("X2")
        Me.txtWSL868_Ch.Text = "0x" + nChannel.ToString("X2")
        Me.txtWSL868_MyAddr.Text = "0x" + nMyAddress.ToString("X4")

    End Sub

    Private Sub Button44_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button44.Click


        Dim nDFT_Model_Type As Byte
        Dim nDFT_Model_Family As Byte
        Dim nDFT_Model_Number As Byte
        Dim nDFT_Major As Byte
        Dim nDFT_Minor As Byte
        Dim nDFT_Review As Byte
        Dim nDFT_Build As Byte
        Dim sModel As String

        If Not WSL868IsOpen() Then Exit Sub

        ' The timeout here is CWSL868CommPort.COMMAND_TIMEOUT_MSEC rather than the literal 1000
        ' used elsewhere.
        If Not (m_CInterface.WSL868Interface.WSL868_GetDeviceVersion(nDFT_Major, nDFT_Minor, nDFT_Review, nDFT_Build, _
                                                                     nDFT_Model_Family, nDFT_Model_Type, nDFT_Model_Number, CWSL868CommPort.COMMAND_TIMEOUT_MSEC)) Then
            MessageBox.Show("Errors during Reading of WSL868 Device Verbose Info ")
            Exit Sub
        End If

        ' The three model bytes are turned into a name under the SAVE_ENERGY brand. The version
        ' parts are padded to two digits and the build is not, so version 1, 2, 3 with build 45
        ' reads "FW 01.02.03 - (45)".
        sModel = CDevice.GetModelNameFromDTF(nDFT_Model_Family, nDFT_Model_Type, nDFT_Model_Number, CDevice.brand.SAVE_ENERGY)
        txtWSL868_DeviceVersion.Text = "Model " & sModel & " FW " _
                                        & nDFT_Major.ToString("00") & "." & nDFT_Minor.ToString("00") & "." & nDFT_Review.ToString("00") _
                                        & " - (" & nDFT_Build.ToString() & ")"

    End Sub

    Private Sub Button40_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button40.Click


        Dim nPowerLevel As Byte

        If Not WSL868IsOpen() Then Exit Sub

        ' The power level is shown as a plain decimal byte, the form Button39 parses back.
        If Not (m_CInterface.WSL868Interface.WSL868_GetPowerLevel(nPowerLevel, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        Me.txtWSL868_PowerAmplitude.Text = nPowerLevel.ToString

    End Sub

    Private Sub Button39_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button39.Click

        Dim nPowerLevel As Byte

        ' The box must parse as a byte before the connection is checked. On success the box is
        ' left as typed, and nothing is read back.
        If Not CUtils.ConvertStringToByteValue(Me.txtWSL868_PowerAmplitude.Text, nPowerLevel) Then
            MessageBox.Show("Invalid Power Level")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        If Not (m_CInterface.WSL868Interface.WSL868_SetPowerLevel(nPowerLevel, 1000)) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button3.Click

        Dim u16WakeupTime As UInt16

        If Not WSL868IsOpen() Then Exit Sub

        ' The wake-up value is a 16-bit number, shown in decimal in the box that Button1 writes
        ' from.
        If Not (m_CInterface.WSL868Interface.WSL868_GetWakeupFromWor(u16WakeupTime, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        Me.txtWSL868_WakeupTime.Text = u16WakeupTime.ToString

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button1.Click

        ' The wake-up time is in milliseconds (5500 by default), so it takes 16 bits.
        Dim u16WakeupTime As UInt16

        ' The UInt16 parser limits the value to 0 through 65535, and text outside that range gets
        ' the invalid message.
        If Not CUtils.ConvertString2Uint16(Me.txtWSL868_WakeupTime.Text, u16WakeupTime) Then
            MessageBox.Show("Invalid Wakeup Value")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        If Not (m_CInterface.WSL868Interface.WSL868_SetWakeupFromWor(u16WakeupTime, 1000)) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub Button37_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button37.Click

        Dim nPacketLen As Byte

        ' The packet length must fit one byte, 0 through 255, before the WSL868 write is
        ' attempted.
        If Not CUtils.ConvertStringToByteValue(Me.txtWSL868_PacketLength.Text, nPacketLen) Then
            MessageBox.Show("Invalid Packet Length")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        If Not (m_CInterface.WSL868Interface.WSL868_SetPacketLength(nPacketLen, 1000)) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub Button36_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button36.Click

        Dim nRFconfig As Byte

        If Not WSL868IsOpen() Then Exit Sub

        ' The radio configuration byte is shown in decimal, the form Button35 parses back.
        If Not (m_CInterface.WSL868Interface.WSL868_GetRadioConfig(nRFconfig, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        Me.txtWSL868_RFconfig.Text = nRFconfig.ToString

    End Sub

    Private Sub Button35_Click(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs) Handles Button35.Click

        Dim nRFconfig As Byte

        ' The radio configuration must parse as a byte. On success no message appears and the box
        ' is not refreshed.
        If Not CUtils.ConvertStringToByteValue(Me.txtWSL868_RFconfig.Text, nRFconfig) Then
            MessageBox.Show("Invalid RF Config")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        If Not (m_CInterface.WSL868Interface.WSL868_SetRadioConfig(nRFconfig, 1000)) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub Button32_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button32.Click

        Dim nCCA_Criteria As Byte

        If Not WSL868IsOpen() Then Exit Sub

        ' The CCA criteria byte is shown in decimal in txtWSL868_CCA, which Button31 writes from.
        If Not (m_CInterface.WSL868Interface.WSL868_GetCCACriteria(nCCA_Criteria, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        Me.txtWSL868_CCA.Text = nCCA_Criteria.ToString

    End Sub

    Private Sub Button31_Click(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs) Handles Button31.Click

        Dim nCCA_Criteria As Byte

        ' The CCA criteria must parse as a byte before the connection check.
        If Not CUtils.ConvertStringToByteValue(Me.txtWSL868_CCA.Text, nCCA_Criteria) Then
            MessageBox.Show("Invalid CCA Criteria")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        If Not (m_CInterface.WSL868Interface.WSL868_SetCCACriteria(nCCA_Criteria, 1000)) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub


    Private Sub Button29_Click(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs) Handles Button29.Click

        If Not WSL868IsOpen() Then Exit Sub

        ' The failure text mentions reading although this is the flash write.
        If Not (m_CInterface.WSL868Interface.WSL868_WriteFlash(1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If
        ' The message asks the user to wait before using the device again. The handler itself does
        ' not wait or block further clicks.
        MessageBox.Show("Write Flash OK, wait 100 millisecond before use again the WSL868 device", "WSL868 Inteface", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub


    Private Sub Button46_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button46.Click

        Dim strSerialNumber As String = ""

        If Not WSL868IsOpen() Then Exit Sub

        ' The serial number comes back as a string and replaces the box's text. Nothing is
        ' reformatted.
        If Not (m_CInterface.WSL868Interface.WSL868_GetDeviceSerialNumber(strSerialNumber, 1000)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        Me.txtWSL868_SerialNumber.Text = strSerialNumber

    End Sub

    Private Sub Button33_Click(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) Handles Button33.Click

        If Not WSL868IsOpen() Then Exit Sub

        ' After a reset nothing on the form is refreshed. The shown values are those from before
        ' the reset.
        If Not (m_CInterface.WSL868Interface.WSL868_ResetDevice(1000)) Then
            MessageBox.Show("Errors during Reset of WSL868 Info")
            Exit Sub
        End If
        MessageBox.Show("Reset Device OK", "WSL868 Inteface", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub Button28_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles Button28.Click


        Dim nCHannel As Byte
        Dim nMyAddress As UInt16
        Dim nPanID As Byte
        Dim sMyFunctionName As String = "Write Network Info"

        ' The WSL868 PAN is parsed as a single byte, unlike the 16-bit PAN of the BITxxRM path.
        ' The channel is a byte and MyAddr uses the node-id parser.
        If Not CUtils.ConvertStringToByteValue(Me.txtWSL868_PanId.Text, nPanID) Then
            MessageBox.Show("Invalid PanID Value", sMyFunctionName)
            Exit Sub
        End If

        If Not CUtils.ConvertStringToByteValue(Me.txtWSL868_Ch.Text, nCHannel) Then
            MessageBox.Show("Invalid Channel Value", sMyFunctionName)
            Exit Sub
        End If

        If Not CUtils.ConvertString2NodeId(Me.txtWSL868_MyAddr.Text, nMyAddress) Then
            MessageBox.Show("Invalid MyAddr Value", sMyFunctionName)
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        ' On success the general network boxes txtMyAddr, txtPanID and txtCH are refilled from
        ' m_CInterface's current values. The txtWSL868_ boxes keep the typed text.
        If (m_CInterface.WSL868Interface.WSL868_SetNetworkInfo(nPanID, nCHannel, nMyAddress, 1000)) Then
            Me.txtMyAddr.Text = "0x" + m_CInterface.SourceAddr.ToString("X2")
            Me.txtPanID.Text = "0x" + m_CInterface.CurrentPanID.ToString("X4")
            Me.txtCH.Text = "0x" + m_CInterface.CurrentChannel.ToString("X2")
        Else
            MessageBox.Show("Errors during Writing WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub buttWriteSerialNumber_Click(ByVal sender As System.Object, _
                      ByVal e As System.EventArgs) Handles buttWriteSerialNumber.Click

        Dim strSerialNumber As String

        strSerialNumber = Me.txtWSL868_SerialNumber.Text

        ' Exactly eight characters are required, so "1234567" and "123456789" are both refused
        ' before the device is checked.
        If strSerialNumber.Length <> 8 Then
            MessageBox.Show("Invalid Lenght of Serial Number", "Write SN")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        ' The empty Then branch means success is silent; only failure shows a message.
        If (m_CInterface.WSL868Interface.WSL868_SetDeviceSerialNumber(strSerialNumber, 1000)) Then
        Else
            MessageBox.Show("Errors during Write of WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub Button34_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button34.Click

        Dim nCmDStatus As Byte

        ' The checkbox maps to 1 for sniffer on and 0 for off.
        If Me.chkWSL868_IsSniffer.Checked Then
            nCmDStatus = 1
        Else
            nCmDStatus = 0
        End If

        If Not WSL868IsOpen() Then Exit Sub

        If m_CInterface.WSL868Interface.WSL868_SetSnifferStatus(nCmDStatus, 1000) Then
        Else
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub

    Private Sub Button41_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button41.Click

        Dim nCmDStatus As Byte

        If Not WSL868IsOpen() Then Exit Sub

        If (m_CInterface.WSL868Interface.WSL868_GetSnifferStatus(nCmDStatus, 1000)) Then
            ' Any non-zero status counts as on, so a reply of 2 also checks the box.
            If nCmDStatus = 0 Then
                Me.chkWSL868_IsSniffer.Checked = False
            Else
                Me.chkWSL868_IsSniffer.Checked = True
            End If
        Else
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' True when the BITxxRM interface has been opened, so BITxxRMInterface exists; otherwise a
    ''' message, and False.
    ''' </summary>
    Private Function BITxxRMIsOpen() As Boolean
        If Not IsNothing(m_CInterface.BITxxRMInterface) Then Return True
        MessageBox.Show("BITxxRMInterface is not open", m_strModuleInfo)
        Return False
    End Function

    ''' <summary>
    ''' True when a WSL868 dongle is open; otherwise a message, and False.
    ''' </summary>
    Private Function WSL868IsOpen() As Boolean
        If (m_CInterface.IsConnetted And m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868) Then Return True
        MessageBox.Show("Selected an unsupported interface", m_strModuleInfo)
        Return False
    End Function

    Private Sub Button47_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles Button47.Click

        ' lst is declared with 11 entries, indices 0 to 10. The ten boxes are taken in order,
        ' txtCounter01 through txtCounter10.
        Dim lst(10) As UInt16
        Dim txtCounters() As TextBox = {txtCounter01, txtCounter02, txtCounter03, txtCounter04, txtCounter05, _
                                        txtCounter06, txtCounter07, txtCounter08, txtCounter09, txtCounter10}

        If Not WSL868IsOpen() Then Exit Sub

        If Not (m_CInterface.WSL868Interface.WSL868_GetKeyCounters(lst)) Then
            MessageBox.Show("Errors during Reading of WSL868 Key Counters")
            Exit Sub
        End If

        ' The list is as long as the reply. Counter KEY_INSTALLATION_COUNTER (0) goes into
        ' txtCounter01; boxes past the end of the list are blanked.
        For i As Integer = 0 To txtCounters.Length - 1
            ' If KEY_INSTALLATION_COUNTER is 0, an 11-entry list fills boxes 1 to 10 from entries
            ' 0 to 9, and a 5-entry list fills boxes 1 to 5 and blanks boxes 6 to 10.
            If (CInterfaces.KEY_INSTALLATION_COUNTER + i < lst.Length) Then
                txtCounters(i).Text = lst(CInterfaces.KEY_INSTALLATION_COUNTER + i).ToString
            Else
                txtCounters(i).Text = ""
            End If
        Next

    End Sub

    Private Sub buttWriteCounters_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles buttWriteCounters.Click

        Dim nCntrIdx As Byte

        ' The counter index is whatever byte the box parses to. No range is checked here before
        ' the call.
        If Not CUtils.ConvertStringToByteValue(Me.txtWriteCntrIdx.Text, nCntrIdx) Then
            MessageBox.Show("Invalid Counter Index")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        ' The dongle cannot write a counter value: KC with an index increments that counter.
        If (m_CInterface.WSL868_IncrementCounter(nCntrIdx, True) <> CInterfaces.e_INTERFACE_RESPONSE.SUCCESS) Then
            MessageBox.Show("Errors during Writing of WSL868 Key Counters")
            Exit Sub
        End If

        ' Reusing the read handler refreshes all ten counter boxes, so a successful change is
        ' visible at once. If that read fails, its own message appears.
        Call Button47_Click(sender, e)

    End Sub

    Private Sub buttGenerate_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles buttGenerate.Click

        ' The text written is the login followed by the password, as typed. The dongle gets one
        ' byte per character and takes at most 61.
        Me.txtSuperUserLoginOut.Text = Me.txtSuperUserLogin1.Text & Me.txtSuperUserPassword1.Text
        ' For example, login "admin" and password "pw" give "adminpw", and the label shows 7.
        Me.lblNumOfByteLogin.Text = Me.txtSuperUserLoginOut.Text.Length.ToString

    End Sub

    Private Sub buttWriteSuperUserPassword_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles buttWriteSuperUserPassword.Click

        ' The 1 to 61 limit applies to the combined text in txtSuperUserLoginOut, not to the
        ' separate login or password boxes. An empty combined text is refused.
        If (Me.txtSuperUserLoginOut.Text.Length = 0) Or (Me.txtSuperUserLoginOut.Text.Length > 61) Then
            MessageBox.Show("Invalid Lenght of Super User Password (1 to 61 bytes)", "Write Super User Password")
            Exit Sub
        End If

        If Not WSL868IsOpen() Then Exit Sub

        ' This call and the password check take no timeout argument, unlike most device calls in
        ' this file.
        If Not (m_CInterface.WSL868Interface.WSL868_SetSuperUserPassword(Me.txtSuperUserLoginOut.Text)) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Button43 checks the text written by buttWriteSuperUserPassword; buttCheckSuperUserPassword
    ''' checks the password box. The answer goes to lblStatus.
    ''' </summary>
    Private Sub buttCheckSuperUserPassword_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles buttCheckSuperUserPassword.Click, Button43.Click

        Dim boRadioEnabled As Boolean
        ' Any sender other than Button43, including a direct call, checks the text of
        ' txtSuperUserPassword1.
        Dim strPassword As String = If(sender Is Button43, Me.txtSuperUserLoginOut.Text, Me.txtSuperUserPassword1.Text)

        If Not WSL868IsOpen() Then Exit Sub

        ' A False return means the check itself failed and gets a message box. A True return with
        ' boRadioEnabled False means the device answered and refused the password, and this is
        ' reported only in lblStatus.
        If Not (m_CInterface.WSL868Interface.WSL868_CheckSuperUserPassword(strPassword, boRadioEnabled)) Then
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Exit Sub
        End If

        If boRadioEnabled Then
            ConsoleMessage("Super User Password OK: radio enabled", False, lblStatus)
        Else
            ConsoleMessage("Super User Password not accepted: radio disabled", False, lblStatus)
        End If

    End Sub

#End Region

#Region "Interface RBT event"

    ''' <summary>
    ''' CheckedChanged fires both when this button becomes checked and when it becomes unchecked.
    ''' The handler sets the text without reading Checked. GSM, BITxxRM and XBEE preset
    ''' RequestToSend, while RS232 and WSL868 preset None, and the user may still change the box.
    ''' </summary>
    Private Sub rdbInterfaceGSM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbInterfaceGSM.CheckedChanged

        Me.cbbCOMPortsHandshake.Text = "RequestToSend"

    End Sub


    Private Sub rdbInterfaceRS232_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbInterfaceRS232.CheckedChanged

        Me.cbbCOMPortsHandshake.Text = "None"

    End Sub

    Private Sub rdbInterfaceBITxxRM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbInterfaceBITxxRM.CheckedChanged

        Me.cbbCOMPortsHandshake.Text = "RequestToSend"

    End Sub

    Private Sub rdbInterfaceXBEE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbInterfaceXBEE.CheckedChanged

        Me.cbbCOMPortsHandshake.Text = "RequestToSend"

    End Sub

    Private Sub rdbInterfaceWSL868_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbInterfaceWSL868.CheckedChanged

        Me.cbbCOMPortsHandshake.Text = "None"

    End Sub

#End Region

#Region "Status Bar"

    ''' <summary>
    ''' Each timer tick redraws the whole status bar from m_CInterface.
    ''' </summary>
    Private Sub timerUpdateStatusBar_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateStatusBar.Tick

        RefreshStatusBar()

    End Sub

    ''' <summary>
    ''' Rebuilds every status-bar field from the current state of m_CInterface: icon, status text,
    ''' COM port, PAN, channel, own address, mode, GSM status and a timestamp.
    ''' </summary>
    Private Sub RefreshStatusBar()
        Dim sReply As String()
        Dim i As Integer
        Dim sRet As String

        ' A missing interface object shows "Internal Error" and leaves every other field as it
        ' was.
        If IsNothing(m_CInterface) Then
            ttssbConnectionStatus.Text = "Internal Error"
            Exit Sub
        End If

        ' Each tick makes a new bitmap, so the one it replaces is disposed.
        Dim oOldImage As Image = ttssbConnectionStatus.Image
        ' The icon follows the IsConnetted flag. The text beside it comes from ConnectionStatus, a
        ' separate value.
        If m_CInterface.IsConnetted Then
            ttssbConnectionStatus.Image = (My.Resources.connected).ToBitmap
        Else
            ttssbConnectionStatus.Image = (My.Resources.not_connected).ToBitmap
        End If
        If Not IsNothing(oOldImage) Then oOldImage.Dispose()
        ttssbConnectionStatus.Text = m_CInterface.ConnectionStatus.ToString()
        ttssbCOMMport.Text = "COM: " & m_CInterface.CommPortName

        ' The fields use fixed-width hex: PAN 0x00AB, channel 0x0C, address 0x0001.
        ttssbPAN.Text = "PAN: 0x" & m_CInterface.CurrentPanID.ToString("X4")
        ttssbCH.Text = "CH: 0x" & m_CInterface.CurrentChannel.ToString("X2")
        ttssbMYNodeID.Text = "MY ADDR: 0x" & m_CInterface.SourceAddr.ToString("X4")

        ' The mode label does not tell RX from TX. MODE_TX and MODE_RX both show TX, the XBEE
        ' 16-bit pair shows TX16 and the 64-bit pair shows TX64. Any other mode shows "Mode: "
        ' with no value.
        Select Case m_CInterface.CurrentMode
            Case CInterfaces.t_INTERFACE_MODE.MODE_TX, CInterfaces.t_INTERFACE_MODE.MODE_RX
                ttssbMode.Text = "TX"
            Case CInterfaces.t_INTERFACE_MODE.XBEE_RX16, CInterfaces.t_INTERFACE_MODE.XBEE_TX16
                ttssbMode.Text = "TX16"
            Case CInterfaces.t_INTERFACE_MODE.XBEE_RX64, CInterfaces.t_INTERFACE_MODE.XBEE_TX64
                ttssbMode.Text = "TX64"
            Case Else
                ttssbMode.Text = "Mode: "
        End Select

        sRet = ""
        ' The GSM status is split at CR, has its LF characters removed, and each trimmed piece
        ' ends with ";". For example, "OK" CR LF "+CSQ: 20" CR LF becomes "OK;+CSQ: 20;;". An
        ' empty status gives "GSM Status: ;".
        sReply = Split(m_CInterface.GSMConnectionStatus, vbCr)
        For i = 0 To sReply.Length - 1
            sReply(i) = sReply(i).Replace(vbLf, "")
            sRet += Trim(sReply(i)) & ";"
        Next
        ttssbPhoneNumber.Text = "GSM Status: " & sRet

        ' The timestamp is local time in the current culture's format.
        tlslblTimestamp.Text = Now.ToString
    End Sub

#End Region

#Region "OpenConnection"

    Private Sub tsbuttOpenConnection_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles tsbuttOpenConnection.Click

        ' The function name serves only as the message-box title when no interface is selected.
        Dim sMyFunctionName As String = "buttConnection_Click"
        Dim sPortName As String = ""
        Dim nBaudRate As Integer = 0
        Dim nParityBit As Parity
        Dim nStopBit As StopBits
        Dim nHandshake As Handshake = Handshake.None

        Cursor.Current = Cursors.WaitCursor

        ' With no interface radio checked the selection is recorded as UNKNOWN, and nothing is
        ' saved or opened.
        If rdbInterfaceRS232.Checked Then
            m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.RS232
            m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.MODE_TX
        ElseIf rdbInterfaceGSM.Checked Then
            m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.GSM
            m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.MODE_TX
        ElseIf rdbInterfaceWSL868.Checked Then
            m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868
            m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.MODE_TX
        ElseIf rdbInterfaceXBEE.Checked Then
            m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.XBEE
            ' For XBEE the mode follows the address radio: 16-bit when rdbXBEE_AddressMode16BIT is
            ' checked, 64-bit otherwise. Every other interface starts in MODE_TX.
            m_CInterface.CurrentMode = If(rdbXBEE_AddressMode16BIT.Checked, CInterfaces.t_INTERFACE_MODE.XBEE_TX16, CInterfaces.t_INTERFACE_MODE.XBEE_TX64)
        ElseIf rdbInterfaceBITxxRM.Checked Then
            m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.BITxxRM
            m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.MODE_TX
        Else
            m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.UNKNOWN
            MessageBox.Show("Select a Valid Interface", sMyFunctionName)
            Exit Sub
        End If

        ' If the serial fields cannot be read, the handler stops here. CurrentInterface and
        ' CurrentMode have already been changed on m_CInterface by then.
        If Not GetRS232InfoFromPannel(sPortName, nBaudRate, nParityBit, nStopBit, nHandshake) Then
            Exit Sub
        End If

        m_CInterface.CommPortName = sPortName
        m_CInterface.CommBaudRate = nBaudRate
        m_CInterface.CommParityBit = nParityBit
        ' Data bits are always set to 8. No panel field supplies them.
        m_CInterface.CommDataBits = 8
        m_CInterface.CommStopBit = nStopBit
        m_CInterface.CommHandshake = nHandshake
        m_CInterface.GSMPhoneNumber = Me.txtGSMnumber.Text

        ' Val takes the leading number, so "500" gives 500 and an empty or non-numeric box gives
        ' 0.
        m_CInterface.CommReadTimeout = CInt(Val(Me.txtCOMReadTimeout.Text))


        ' The interface and the mode are stored as their numeric enum values before the port is
        ' opened, so they are saved even when the open fails.
        SetValue(ERegistry.DEFAULT_COM_PORT, CInt(m_CInterface.CurrentInterface).ToString)
        SetValue(ERegistry.CURRENT_PROTOCOL_MODE, CInt(m_CInterface.CurrentMode).ToString())

        lblCommandMode.Text = ""
        lblFwVersion.Text = ""

        ' The open and close buttons are toggled so that only one of them is enabled, according to
        ' the result of OpenConnection.
        If m_CInterface.OpenConnection(True, True) Then
            tsbuttOpenConnection.Enabled = False
            tsbuttCloseConnection.Enabled = True

            ' The network boxes are filled from the interface object's values as they stand after
            ' the open.
            txtMyAddr.Text = "0x" + m_CInterface.SourceAddr.ToString("X4")
            txtPanID.Text = "0x" + m_CInterface.CurrentPanID.ToString("X4")
            txtCH.Text = "0x" + m_CInterface.CurrentChannel.ToString("X2")

            ' Only a WSL868 connection gets the model and firmware label, built from
            ' m_CInterface.Device and CurrentDeviceFirmwareVersion, and only WSL868 hides
            ' lblCommandMode.
            If (m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868) Then

                Dim sModel As String

                sModel = CDevice.GetModelNameFromDTF(m_CInterface.Device.Family, m_CInterface.Device.Type, m_CInterface.Device.Model, CDevice.brand.SAVE_ENERGY)
                lblFwVersion.Text = "Model " & sModel & " FW " _
                                            & m_CInterface.CurrentDeviceFirmwareVersion.Major.ToString("00") & "." & m_CInterface.CurrentDeviceFirmwareVersion.Minor.ToString("00") & "." _
                                            & m_CInterface.CurrentDeviceFirmwareVersion.Review.ToString("00") _
                                            & " - (" & m_CInterface.CurrentDeviceBoardVersion.ToString() & ")"
                lblCommandMode.Visible = False

            End If

        Else
            tsbuttOpenConnection.Enabled = True
            tsbuttCloseConnection.Enabled = False
        End If

        ' The panel is refreshed after both a successful and a failed open.
        RefreshPannel(m_CInterface)

        Cursor.Current = Cursors.Default

    End Sub

    Private Sub tsbuttCloseConnection_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles tsbuttCloseConnection.Click

        ' CloseConnection returns True even when the close fails; RefreshPannel shows the
        ' resulting ConnectionStatus.
        If (m_CInterface.IsConnetted) Then
            ' CloseConnection is called only while the interface reports a connection. The labels
            ' are cleared and the panel refreshed in either case.
            Call m_CInterface.CloseConnection()
        End If
        lblCommandMode.Text = ""
        lblFwVersion.Text = ""
        RefreshPannel(m_CInterface)

    End Sub

    Private Sub tsbuttRefreshConnections_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) Handles tsbuttRefreshConnections.Click

        ' Passes the form's forced-interface settings, its COM list and cboInterfaceList to the
        ' shared CInterfaces routine, with NONE_USB as the port-type argument.
        CInterfaces.RefreshConnectionsPannel(m_boForceInterface, m_ForcedInterface, CInterfaces.t_INTERFACE_PORT.NONE_USB, m_ComList, cboInterfaceList, "", False, False)

    End Sub

#End Region

End Class
