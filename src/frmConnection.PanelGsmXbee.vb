' Connection-form code that loads serial-port settings from the registry and keeps the panel's
' buttons, radio buttons and text fields in step with the shared m_CInterface object. It also
' sends GSM AT commands and raw hex packets, and reads and writes XBee radio parameters.
' RefreshPannel reads the registry only on its first effective call, then copies the interface's
' current state into the controls on every call. Each GSM and XBee button handler makes one call
' through m_CInterface or its GSMInterface/XBEEInterface sub-objects. On a True result the handler
' fills or updates controls. On a False result most handlers show a MessageBox, and any exception
' they catch goes to ConsoleMessage.
Imports System.Windows.Forms
Imports System.IO.Ports

Imports SEUTILS
Imports SEUTILS.CRegistry

Partial Public Class frmConnection
    Inherits System.Windows.Forms.Form

#Region " CONNECTION specific routine and functions "

    '========================================================================================
    ' Refresh System status and enable/disable Controls
    '========================================================================================
    Private Function RefreshPannel(ByVal currInteface As CInterfaces) As Boolean

        '=====================================================================================
        '== executed only at Startup
        If (m_CInterface.CommPortName = "") Then
            ' An empty CommPortName marks that the registry has not been read yet. Once a
            ' non-empty name is assigned, later calls skip this block and go straight to the
            ' control refresh. If the registry itself holds an empty name, the block runs again on
            ' every call.
            m_CInterface.CommPortName = GetValue(ERegistry.COMM_ITF).ToString
            ' Val reads the leading numeric part of the stored text, so "9600" gives 9600 and
            ' "115200 baud" gives 115200. Text with no leading digits gives 0, which is then
            ' stored as the baud rate.
            m_CInterface.CommBaudRate = CInt(Val(GetValue(ERegistry.COMM_BAUDRATE).ToString))
            ' The data-bit count is fixed here rather than read from the registry like the other
            ' line settings.
            m_CInterface.CommDataBits = 8

            ' Parity is stored as a single letter, the same letters the display code further down
            ' writes back into txtCOMParity. An unknown letter returns False after CommPortName
            ' and CommBaudRate are already assigned. That non-empty name makes later calls skip
            ' this whole block, so parity, stop bits and handshake keep whatever values they had.
            Select Case GetValue(ERegistry.COMM_BIT_PARITY).ToString
                Case ("E") : m_CInterface.CommParityBit = Parity.Even
                Case "N" : m_CInterface.CommParityBit = Parity.None
                Case "O" : m_CInterface.CommParityBit = Parity.Odd
                Case "M" : m_CInterface.CommParityBit = Parity.Mark
                Case "S" : m_CInterface.CommParityBit = Parity.Space
                Case Else
                    MessageBox.Show("Invalid Comm Parity Setting")
                    Return False
            End Select

            ' The stop-bit strings "N", "1", "1.5" and "2" are the exact inverse of the
            ' txtCOMStopBit mapping below, so a value read here round-trips to the same text on
            ' screen.
            Select Case GetValue(ERegistry.COMM_BIT_STOP).ToString
                Case "N" : m_CInterface.CommStopBit = StopBits.None
                Case "1" : m_CInterface.CommStopBit = StopBits.One
                Case "1.5" : m_CInterface.CommStopBit = StopBits.OnePointFive
                Case "2" : m_CInterface.CommStopBit = StopBits.Two
                Case Else
                    MessageBox.Show("Invalid Comm Stop Bit Setting")

                    Return False

            End Select

            ' Handshake text must equal one of the four Handshake member names as written here.
            ' Any other text, including an empty value, ends the refresh with False before any
            ' control is touched.
            Select Case GetValue(ERegistry.COMM_HANDSHAKE).ToString
                Case "None" : m_CInterface.CommHandshake = Handshake.None
                Case "RequestToSend" : m_CInterface.CommHandshake = Handshake.RequestToSend
                Case "RequestToSendXOnXOff" : m_CInterface.CommHandshake = Handshake.RequestToSendXOnXOff
                Case "XOnXOff" : m_CInterface.CommHandshake = Handshake.XOnXOff

                Case Else
                    MessageBox.Show("Invalid Comm Handshake Setting")

                    Return False

            End Select

        End If

        '== enable or disable connection buttons
        ' A link is up: a second Open would build a second port on the same device.
        Dim boLinkUp As Boolean = m_CInterface.IsConnetted
        If boLinkUp Then
            ' Close stays enabled in both branches; only Open changes.
            tsbuttOpenConnection.Enabled = False
            tsbuttCloseConnection.Enabled = True

        Else
            tsbuttOpenConnection.Enabled = True
            tsbuttCloseConnection.Enabled = True

        End If

        '=====================================================================================
        rdbInterfaceRS232.Enabled = True
        ' All five interface radio buttons are re-enabled on every call, and the branches below
        ' then disable the others only while the selected interface reports its connected status.
        ' The lock therefore lifts on the first refresh after the status changes. When the current
        ' interface is XBEE or BITxxRM, no branch matches, so every radio button stays enabled and
        ' none is checked here.
        rdbInterfaceXBEE.Enabled = True
        rdbInterfaceGSM.Enabled = True
        rdbInterfaceBITxxRM.Enabled = True
        rdbInterfaceWSL868.Enabled = True

        If (m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.GSM) Then
            rdbInterfaceGSM.Checked = True
            ' Only GSM_CONNECTED locks the other four choices; any other GSM status leaves them
            ' selectable.
            If (m_CInterface.ConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTED) Then
                rdbInterfaceRS232.Enabled = False
                rdbInterfaceXBEE.Enabled = False
                rdbInterfaceBITxxRM.Enabled = False
                rdbInterfaceWSL868.Enabled = False
            End If
        ElseIf (m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.RS232) Then
            rdbInterfaceRS232.Checked = True
            If (m_CInterface.ConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTED) Then
                rdbInterfaceGSM.Enabled = False
                rdbInterfaceXBEE.Enabled = False
                rdbInterfaceBITxxRM.Enabled = False
                rdbInterfaceWSL868.Enabled = False
            End If
        ElseIf (m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868) Then
            rdbInterfaceWSL868.Checked = True
            ' For WSL868 the lock depends on the CONNECTED_IN_USE status, not on a plain connected
            ' status.
            If (m_CInterface.ConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.WSL868_CONNECTED_IN_USE) Then
                rdbInterfaceRS232.Enabled = False
                rdbInterfaceXBEE.Enabled = False
                rdbInterfaceBITxxRM.Enabled = False
                rdbInterfaceGSM.Enabled = False
            End If
        End If

        '=====================================================================================
        If boLinkUp Then
            tsbuttOpenConnection.Enabled = False
            tsbuttCloseConnection.Enabled = True

        Else
            tsbuttOpenConnection.Enabled = True
            tsbuttCloseConnection.Enabled = True

        End If

        '=====================================================================================

        cboInterfaceList.Text = m_CInterface.CommPortName

        ' The fields below show the values held in m_CInterface, whether they came from the
        ' registry block above or were set elsewhere, so the form always reflects the interface
        ' object rather than the registry.
        txtCOMBaudRate.Text = (m_CInterface.CommBaudRate.ToString)

        ' Case Else is reached only for a Parity value outside the five members, which then shows
        ' "?".
        Select Case (m_CInterface.CommParityBit)
            Case Parity.Even : txtCOMParity.Text = "E"
            Case Parity.None : txtCOMParity.Text = "N"
            Case Parity.Odd : txtCOMParity.Text = "O"
            Case Parity.Mark : txtCOMParity.Text = "M"
            Case Parity.Space : txtCOMParity.Text = "S"
            Case Else : txtCOMParity.Text = "?"
        End Select

        Select Case (m_CInterface.CommStopBit)
            Case StopBits.None : txtCOMStopBit.Text = "N"
            Case StopBits.One : txtCOMStopBit.Text = "1"
            Case StopBits.OnePointFive : txtCOMStopBit.Text = "1.5"
            Case StopBits.Two : txtCOMStopBit.Text = "2"
            Case Else : txtCOMStopBit.Text = "?"
        End Select

        Select Case (m_CInterface.CommHandshake)
            Case Handshake.None : cbbCOMPortsHandshake.Text = "None"
            Case Handshake.RequestToSend : cbbCOMPortsHandshake.Text = "RequestToSend"
            Case Handshake.RequestToSendXOnXOff : cbbCOMPortsHandshake.Text = "RequestToSendXOnXOff"
            Case Handshake.XOnXOff : cbbCOMPortsHandshake.Text = "XOnXOff"
            Case Else : cbbCOMPortsHandshake.Text = "?"
        End Select

        ' "X4" pads to at least four hex digits, e.g. SourceAddr 10 shows "0x000A" and 4660 shows
        ' "0x1234". A value above 0xFFFF shows more digits.
        txtMyAddr.Text = "0x" & m_CInterface.SourceAddr.ToString("X4")

        txtPanID.Text = "0x" & m_CInterface.CurrentPanID.ToString("X4")
        ' "X2" pads the channel to two digits, e.g. channel 12 shows "0x0C".
        txtCH.Text = "0x" & m_CInterface.CurrentChannel.ToString("X2")

        txtGSMnumber.Text = m_CInterface.GSMPhoneNumber

        '-----------------
        'XBEE Address mode
        rdbXBEE_AddressMode16BIT.Checked = False
        rdbXBEE_AddressMode64BIT.Checked = False
        If (m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.XBEE_TX64) Then
            rdbXBEE_AddressMode64BIT.Checked = True
        ElseIf (m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.XBEE_TX16) Then
            rdbXBEE_AddressMode16BIT.Checked = True
        End If
        '------------------
        Return True


    End Function


    Private Sub buttCSPROD_GSM_Clear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttCSPROD_GSM_Clear.Click
        ' Clears only the receive log box; nothing is sent to the interface.
        txtCSPROD_GSM_RxStatus.Clear()
    End Sub

    Private Sub butCSPROD_GSM_SendAT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCSPROD_GSM_SendAT.Click

        ' The first three AT buttons pass their text box contents unchanged to
        ' m_CInterface.SendATCommand. No result is checked, so a failed send gives no message
        ' here.
        m_CInterface.SendATCommand(txtCSPROD_GSM_SendATcmd.Text)

    End Sub

    Private Sub butCSPROD_GSM_SendAT2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCSPROD_GSM_SendAT2.Click

        m_CInterface.SendATCommand(txtCSPROD_GSM_SendATcmd2.Text)

    End Sub

    Private Sub butCSPROD_GSM_SendAT3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCSPROD_GSM_SendAT3.Click

        m_CInterface.SendATCommand(txtCSPROD_GSM_SendATcmd3.Text)

    End Sub

    Private Sub butSendTMTC2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSendTMTC2.Click
        ' errMsg holds the handler name and is used only as the MessageBox caption.
        Dim errMsg As String = ""
        Dim myPacket As Byte() = Nothing


        errMsg = "butSendTMTC2_Click"

        '-------------------------------------------
        'Verifichiamo che l'ultima operazione di conversione sia riuscita (CRC!)

        If (Not CUtils.ConvertStringToByteArray(txtHexString2.Text, myPacket)) Then

            ' When the hex text does not convert, the packet is not sent and myPacket is left
            ' unused.
            MessageBox.Show("Invaid Hex Packet", errMsg)
            Exit Sub

        End If

        '-------------------------------------------

        If (Not m_CInterface.SendPacketToSwitch(m_CInterface.Channel, myPacket, 0)) Then
            ' The packet goes out on whatever m_CInterface.Channel currently holds. A False return
            ' is only reported, and the send is not retried.
            MessageBox.Show("Error Sending the GSM Raw Packet", errMsg)

        End If

    End Sub

    Private Sub butCSPROD_GSM_SendAT4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCSPROD_GSM_SendAT4.Click

        ' Unlike the other AT send buttons, this one calls the GSM interface object directly
        ' instead of going through m_CInterface, so it needs GSMInterface, which exists only once
        ' a GSM connection has been opened.
        If IsNothing(m_CInterface.GSMInterface) Then
            ' m_strModuleInfo serves as the caption of the warning shown when no GSM interface
            ' object exists.
            MessageBox.Show("GSMInterface is not open", m_strModuleInfo)
            Exit Sub
        End If
        m_CInterface.GSMInterface.SendATCommand(txtCSPROD_GSM_SendATcmd4.Text)

    End Sub

    Private Sub buttSendATCmdWaitResponse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttSendATCmdWaitResponse1.Click
        Dim rMessage As String = ""

        ' Only a True return appends the response text followed by a line break to the receive
        ' log. On False the log is left unchanged and no message is shown.
        If (m_CInterface.SendATcmdWaitResponse(txtSendATcmd.Text, rMessage, 1000, False, "")) Then
            txtCSPROD_GSM_RxStatus.Text &= rMessage
            txtCSPROD_GSM_RxStatus.Text &= vbCrLf
        End If


    End Sub

#End Region


    '=====================================================================================================================
    '========= XBEE routine
    '=====================================================================================================================

    Private Sub buttReadNI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttReadNI.Click
        ' Each XBee handler below dereferences m_CInterface.XBEEInterface directly. If that object
        ' is Nothing, the NullReferenceException lands in the Catch block and is sent to
        ' ConsoleMessage.
        Try

            Dim ReadValue As String = ""

            Cursor.Current = Cursors.WaitCursor

            ' On success the identifier read from the radio replaces the text box contents. On
            ' failure the box keeps its previous text.
            If (m_CInterface.XBEEInterface.XBEE_READ_NetworkIdentifier(ReadValue, 1000)) Then

                txtNetworkIdentifier.Text = ReadValue

            Else
                MessageBox.Show("Error during XBEE_READ_NetworkIdentifier Request", "XBEE Comunication")

            End If

            ' The cursor is restored on both the normal path and the exception path, so a failed
            ' read does not leave the wait cursor showing.
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)

        End Try

    End Sub

    Private Sub buttWriteNI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttWriteNI.Click
        Dim WriteValue As String = ""

        Try

            Cursor.Current = Cursors.WaitCursor

            ' The text box contents are written as they are; this handler checks neither length
            ' nor characters.
            WriteValue = txtNetworkIdentifier.Text
            If (Not m_CInterface.XBEEInterface.XBEE_WRITE_NetworkIdentifier(WriteValue, 1000)) Then


                MessageBox.Show("Error during XBEE_WRITE_NetworkIdentifier  Request", "XBEE Comunication")
            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the node list view from scratch on each call by clearing both items and columns. A
    ''' new discovery therefore replaces the previous list instead of appending to it.
    ''' </summary>
    Private Sub XBEE_AddNodesToListView(ByVal listofnode() As CWSL868CommPort.st_Node)
        Dim i As Integer
        Dim sNodeLabel As String
        Try

            lwNodes.Items.Clear()
            lwNodes.Columns.Clear()
            lwNodes.View = View.Details
            lwNodes.LabelEdit = True
            lwNodes.AllowColumnReorder = True
            lwNodes.CheckBoxes = True
            lwNodes.FullRowSelect = True
            lwNodes.GridLines = True

            ' A width of -2 sizes each column to its header text, and the final AutoResizeColumns
            ' call applies the same header-based sizing again after the rows are added.
            lwNodes.Columns.Add("NODE", -2, HorizontalAlignment.Left)
            lwNodes.Columns.Add("MY", -2, HorizontalAlignment.Left)
            lwNodes.Columns.Add("SH", -2, HorizontalAlignment.Left)
            lwNodes.Columns.Add("SL", -2, HorizontalAlignment.Left)
            lwNodes.Columns.Add("BD", -2, HorizontalAlignment.Left)
            lwNodes.Columns.Add("NI", -2, HorizontalAlignment.Left)

            ' GetUpperBound(0) is -1 for an empty array, so the loop does not run and the view
            ' shows headers only. A Nothing array throws inside the Try and is logged.
            For i = 0 To listofnode.GetUpperBound(0)
                'Create a new Node
                If ((Not listofnode(i).SerialNumberHi = 0) And Not (listofnode(i).SerialNumberLow = 0)) Then
                    ' The label joins the two serial halves in unpadded hex, e.g. Hi &H13A200 and
                    ' Low &H40A1B2C3 give "13A200-40A1B2C3". The item uses image index 1.
                    sNodeLabel = Hex(listofnode(i).SerialNumberHi) & "-" & Hex(listofnode(i).SerialNumberLow)
                    Dim NewItem As New ListViewItem(sNodeLabel, 1)

                    ' The sub-items must be added in the same order as the columns created above
                    ' (MY, SH, SL, BD, NI), because a ListView places sub-items by position.
                    NewItem.SubItems.Add(Hex(listofnode(i).MySourceAddress))
                    NewItem.SubItems.Add(Hex(listofnode(i).SerialNumberHi))
                    NewItem.SubItems.Add(Hex(listofnode(i).SerialNumberLow))
                    NewItem.SubItems.Add(listofnode(i).DB.ToString)
                    NewItem.SubItems.Add(listofnode(i).NI)

                    lwNodes.Items.AddRange(New ListViewItem() {NewItem})
                End If
            Next

            lwNodes.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub


    Private Sub buttNodeDiscover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttNodeDiscover.Click
        Try

            Cursor.Current = Cursors.WaitCursor


            '=========================================================

            If (m_CInterface.XBEEInterface.XBEE_NodeDiscovery(5000)) Then
                ' The node list is fetched only after discovery returns True. On failure the
                ' handler exits before the cursor-reset line further down.
                XBEE_AddNodesToListView(m_CInterface.XBEEInterface.GetNodeList)

            Else
                MessageBox.Show("Errore during NodeDiscovery_RequestStart Request", "XBEE comm Error")
                Exit Sub

            End If


            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    Private Sub butAllowedChannelGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAllowedChannelGet.Click

        ' The wait cursor is set before the Try, so an exception during the declarations below
        ' would not restore it.
        Cursor.Current = Cursors.WaitCursor
        Dim rvalue As UInteger
        Dim bArray As System.Collections.BitArray

        Try

            If (m_CInterface.XBEEInterface.XBEE_Get_ValidChannels(rvalue, 1000)) Then

                Dim bytearray(1) As Byte
                ' This splits the low 16 bits of the channel mask into two little-endian bytes,
                ' e.g. &H1801 gives byte 0 = &H01 and byte 1 = &H18. A value above &HFFFF makes
                ' the second byte overflow, which raises an exception that is caught and logged.
                bytearray(0) = rvalue Mod 256
                bytearray(1) = rvalue \ 256

                'Ora riempiamo l'array di Bit con i dati della risposta
                bArray = New System.Collections.BitArray(bytearray)

                ' A BitArray built from bytes puts bit 0 of byte 0 at index 0, so index n maps to
                ' channel 11 + n. With &H1801, index 0 is set for Ch11, and byte &H18 sets indices
                ' 11 and 12 for Ch22 and Ch23.
                xbeeChannelCh11.Checked = bArray(0)
                xbeeChannelCh12.Checked = bArray(1)
                xbeeChannelCh13.Checked = bArray(2)
                xbeeChannelCh14.Checked = bArray(3)
                xbeeChannelCh15.Checked = bArray(4)
                xbeeChannelCh16.Checked = bArray(5)
                xbeeChannelCh17.Checked = bArray(6)
                xbeeChannelCh18.Checked = bArray(7)
                xbeeChannelCh19.Checked = bArray(8)
                xbeeChannelCh20.Checked = bArray(9)
                xbeeChannelCh21.Checked = bArray(10)
                xbeeChannelCh22.Checked = bArray(11)
                xbeeChannelCh23.Checked = bArray(12)
                xbeeChannelCh24.Checked = bArray(13)
                xbeeChannelCh25.Checked = bArray(14)
                xbeeChannelCh26.Checked = bArray(15)

            Else
                MessageBox.Show("Error during XBEE_Get_ValidChannels  Request", "XBEE Comunication")

            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    Private Sub butAllowedChannelSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAllowedChannelSet.Click
        Dim nChannelMask As UInteger

        Dim bytearray(1) As Byte
        ' A BitArray built from two zero bytes holds 16 bits, all False, which are then
        ' overwritten from the checkboxes.
        Dim bArray As New System.Collections.BitArray(bytearray)

        Try

            'Allowed Channel is an 2 Bytes payload where :
            'valid bit meand that corrispondent channel is allowed
            '-------------------
            ' Byte 0 |  Bit 0 | Ch 11
            ' Byte 0 |  Bit 1 | Ch 12
            ' Byte 0 |  Bit 2 | Ch 13
            ' Byte 0 |  Bit 3 | Ch 14
            ' Byte 0 |  Bit 4 | Ch 15
            ' Byte 0 |  Bit 5 | Ch 16
            ' Byte 0 |  Bit 6 | Ch 17
            ' Byte 0 |  Bit 7 | Ch 18
            ' Byte 1 |  Bit 0 | Ch 19
            ' Byte 1 |  Bit 1 | Ch 20
            ' Byte 1 |  Bit 2 | Ch 21
            ' Byte 1 |  Bit 3 | Ch 22
            ' Byte 1 |  Bit 4 | Ch 23
            ' Byte 1 |  Bit 5 | Ch 24
            ' Byte 1 |  Bit 6 | Ch 25
            ' Byte 1 |  Bit 7 | Ch 26
            '---------------------
            bArray(0) = xbeeChannelCh11.Checked
            bArray(1) = xbeeChannelCh12.Checked
            bArray(2) = xbeeChannelCh13.Checked
            bArray(3) = xbeeChannelCh14.Checked
            bArray(4) = xbeeChannelCh15.Checked
            bArray(5) = xbeeChannelCh16.Checked
            bArray(6) = xbeeChannelCh17.Checked
            bArray(7) = xbeeChannelCh18.Checked
            bArray(8) = xbeeChannelCh19.Checked
            bArray(9) = xbeeChannelCh20.Checked
            bArray(10) = xbeeChannelCh21.Checked
            bArray(11) = xbeeChannelCh22.Checked
            bArray(12) = xbeeChannelCh23.Checked
            bArray(13) = xbeeChannelCh24.Checked
            bArray(14) = xbeeChannelCh25.Checked
            bArray(15) = xbeeChannelCh26.Checked

            Dim iBit As Integer

            ' Each checked channel adds 2 ^ index to the mask, the inverse of the Get handler. For
            ' example, only Ch11 and Ch26 checked gives 1 + 32768 = 32769 (&H8001).
            For iBit = 0 To 15
                If (bArray(iBit)) Then
                    ' 2 ^ iBit is a Double, so CUInt converts the sum back. nChannelMask starts at 0,
                    ' so an all-clear form sends 0.
                    nChannelMask = CUInt(nChannelMask + 2 ^ iBit)
                End If
            Next

            ' The success branch is empty; only a False return is reported to the user.
            If (m_CInterface.XBEEInterface.XBEE_Set_ValidChannels(nChannelMask, 1000)) Then

            Else
                MessageBox.Show("Error during XBEE_Set_ValidChannels  Request", "XBEE Comunication")

            End If

        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try

    End Sub

    Private Sub buttReadCoordinatorAssociation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttReadCoordinatorAssociation.Click
        Dim rbyte As Byte
        Dim bArray As System.Collections.BitArray

        Try

            Cursor.Current = Cursors.WaitCursor


            ' Only bits 0 to 2 of the returned byte are used, one per checkbox. The checkboxes are
            ' enabled only after a successful read, and the upper five bits are ignored.
            If (m_CInterface.XBEEInterface.XBEE_Get_CoordinatorAssociationStatus(rbyte, 1000)) Then
                Dim bytearray(0) As Byte
                bytearray(0) = rbyte

                'Ora riempiamo l'array di Bit con i dati della risposta
                bArray = New System.Collections.BitArray(bytearray)

                chkInstCoordReassingPanID.Checked = bArray(0)
                chkInstCoordReassingPanID.Enabled = True

                chkInstCoordReassingChannel.Checked = bArray(1)
                chkInstCoordReassingChannel.Enabled = True

                chkInstCoordAllowAssociate.Checked = bArray(2)
                chkInstCoordAllowAssociate.Enabled = True



            Else
                MessageBox.Show("Error during XBEE_Get_CoordinatorAssociationStatus Request", "XBEE Comunication")

            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub buttWriteCoordinatorAssociation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttWriteCoordinatorAssociation.Click
        Try

            ' The first argument is always False; the three checkbox states follow in the same bit
            ' order that the read handler uses.
            If (m_CInterface.XBEEInterface.XBEE_Set_CoordinatorAssociationStatus(False, chkInstCoordReassingPanID.Checked, chkInstCoordReassingChannel.Checked, chkInstCoordAllowAssociate.Checked, 1000)) Then



            Else
                MessageBox.Show("Error during XBEE_Set_CoordinatorAssociationStatus Request", "XBEE Comunication")

            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub buttReadA1EDAssociation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttReadA1EDAssociation.Click
        Cursor.Current = Cursors.WaitCursor
        Dim rbyte As Byte
        Dim bArray As System.Collections.BitArray

        Try
            ' The end-device byte maps bits 0 to 3 onto four checkboxes, which are enabled after a
            ' successful read. A False return changes nothing and shows no message.
            If (m_CInterface.XBEEInterface.XBEE_GET_EndDeviceNetworkAssociation(rbyte, 1000)) Then

                Dim bytearray(0) As Byte
                bytearray(0) = rbyte

                'Ora riempiamo l'array di Bit con i dati della risposta
                bArray = New System.Collections.BitArray(bytearray)

                chkInstEDReassingPanID.Checked = bArray(0)
                chkInstEDReassingPanID.Enabled = True

                chkInstEDReassingChannel.Checked = bArray(1)
                chkInstEDReassingChannel.Enabled = True

                chkInstEDAutoAssociate.Checked = bArray(2)
                chkInstEDAutoAssociate.Enabled = True

                chkInstEDPollCoordOnPinWake.Checked = bArray(3)
                chkInstEDPollCoordOnPinWake.Enabled = True
            End If
        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub buttA1EDWriteAssociation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttA1EDWriteAssociation.Click
        Try

            ' Sends the four checkbox states in the same bit order the read handler fills them,
            ' again with False as the first argument.
            If (m_CInterface.XBEEInterface.XBEE_SET_EndDeviceNetworkAssociation(False, chkInstEDReassingPanID.Checked, chkInstEDReassingChannel.Checked, chkInstEDAutoAssociate.Checked, chkInstEDPollCoordOnPinWake.Checked, 1000)) Then

            Else
                MessageBox.Show("Error during XBEE_SET_EndDeviceNetworkAssociation Request", "XBEE Comunication")

            End If


        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub buttReadCoordEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttReadCoordEnable.Click
        Dim rvalue As CWSL868CommPort.t_CoordinatorEnable

        Try

            If (m_CInterface.XBEEInterface.XBEE_Get_CoordinatorEnabledStatus(rvalue, 1000)) Then

                ' A value other than the coordinator or end-device member clears both radio
                ' buttons, so neither role appears selected.
                If (rvalue = CWSL868CommPort.t_CoordinatorEnable.Set_Coordinator) Then
                    rbCoordEnable.Checked = True
                ElseIf (rvalue = CWSL868CommPort.t_CoordinatorEnable.Set_EndDevice) Then
                    rbCoordDisable.Checked = True
                Else
                    rbCoordEnable.Checked = False
                    rbCoordDisable.Checked = False
                End If

            Else
                MessageBox.Show("Error during XBEE_Get_CoordinatorEnabledStatus  Request", "XBEE Comunication")

            End If

        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub buttSetCoordinatorEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttSetCoordinatorEnabled.Click
        Try
            ' Any state other than rbCoordEnable being checked, including neither button checked,
            ' sends the end-device setting.
            If (rbCoordEnable.Checked) Then
                If (Not m_CInterface.XBEEInterface.XBEE_Set_CoordinatorEnabledStatus(CWSL868CommPort.t_CoordinatorEnable.Set_Coordinator, 1000)) Then
                    MessageBox.Show("Error during XBEE_Set_CoordinatorEnabledStatus  Request", "XBEE Comunication")
                End If
            Else
                If (Not m_CInterface.XBEEInterface.XBEE_Set_CoordinatorEnabledStatus(CWSL868CommPort.t_CoordinatorEnable.Set_EndDevice, 1000)) Then
                    MessageBox.Show("Error during XBEE_Set_CoordinatorEnabledStatus  Request", "XBEE Comunication")
                End If
            End If
        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub buttAssociationInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttAssociationInfo.Click
        Dim rvalue As CXBEECommPort.t_AssociationIndication

        Try

            If (m_CInterface.XBEEInterface.XBEE_GetAssociationInfo(rvalue, 1000)) Then
                ' ToString shows the enum member name. A returned number with no matching member
                ' is shown as the number itself.
                lblAssociationInfo.Text = rvalue.ToString
            Else
                MessageBox.Show("Xbee error executing XBEE_GetAssociationInfo")
            End If
        Catch ex As Exception
            ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub

End Class
