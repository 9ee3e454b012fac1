Imports System.Reflection
Imports ObriNix

''' <summary>
''' The main window and the wake-up dialog; the jobs that need a dongle use the WSL868 stand-in on
''' /dev/ttyUSB0 (DeviceFixture).
''' </summary>
<Collection("Devices")>
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' Texts of the message boxes opened while a test pumps the window; each box is closed at once.
    ''' </summary>
    Private ReadOnly m_Messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks only while a message loop runs. That loop is either Pump or the
    ''' loop of the modal message box, which is why the boxes get closed even while PerformClick
    ''' blocks on them.
    ''' </summary>
    Private WithEvents m_BoxCloser As New Timer With {.Interval = 50, .Enabled = True}

    Private Sub m_BoxCloser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_BoxCloser.Tick
        ' Message boxes are found by their internal form type name, and their text is read from a
        ' private field by reflection. ToList copies the list first, because Close changes
        ' OpenForms during the loop.
        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            m_Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each timer must be disposed with
    ''' its instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_BoxCloser.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the message loop for about ms milliseconds, in 10 ms steps, so that handlers, layout
    ''' and the box-closing timer get their turn.
    ''' </summary>
    Private Shared Sub Pump(ByVal ms As Integer)
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Searches the whole control tree. A missing name throws on index 0, and a control of another
    ''' type throws in CType.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The main window as Sub Main makes it, in a Debug build.</summary>
    Private Function ShowWindow() As frmConnection
        ' The globals are set before construction, since the window's title ends in " DEBUG
        ' VERSION" under these settings.
        g_MODE_DEBUG = True
        g_MODE_SUPERUSER = False
        g_BRAND = e_BRAND.SAVE_ENERGY
        Dim f As New frmConnection(Nothing)
        f.Show()
        ' Lets the window's startup handlers finish before the test reads its controls.
        Pump(500)
        Return f
    End Function

    <Fact>
    Public Sub Window_StartsWithTitleAndStatusBarFilled()
        Using f = ShowWindow()
            Assert.StartsWith("TorlaTra Device Connection Pannel - Ver:", f.Text)
            Assert.EndsWith(" DEBUG VERSION", f.Text)
            Dim status = Find(Of StatusStrip)(f, "StatusStrip").Items("ttssbConnectionStatus")
            Assert.Equal("NOT_CONNECTED", status.Text)
            Assert.NotNull(status.Image)
        End Using
    End Sub

    <Fact>
    Public Sub SuperUserGenerate_ShowsTheTextToWriteAndItsBytes_AndDongleButtonsNeedAnOpenDongle()
        Using f = ShowWindow()
            Find(Of TabControl)(f, "TabControl1").SelectedTab = Find(Of TabPage)(f, "TabPage8")
            Find(Of TextBox)(f, "txtSuperUserLogin1").Text = "admin"
            Find(Of TextBox)(f, "txtSuperUserPassword1").Text = "secret"
            Find(Of Button)(f, "buttGenerate").PerformClick()
            Assert.Equal("adminsecret", Find(Of TextBox)(f, "txtSuperUserLoginOut").Text)
            ' "adminsecret" is 11 characters long.
            Assert.Equal("11", Find(Of Label)(f, "lblNumOfByteLogin").Text)

            ' Cleared so that only the boxes raised by the three clicks below are compared.
            m_Messages.Clear()
            Find(Of Button)(f, "Button47").PerformClick()
            Find(Of Button)(f, "Button43").PerformClick()
            Find(Of Button)(f, "Button38").PerformClick()
            Assert.Equal({"Selected an unsupported interface", "Selected an unsupported interface", "Selected an unsupported interface"}, m_Messages)
            ' An index of 256 must be refused before anything is sent.
            Find(Of TextBox)(f, "txtWriteCntrIdx").Text = "256"
            Find(Of Button)(f, "buttWriteCounters").PerformClick()
            Assert.Equal("Invalid Counter Index", m_Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub BITxxRMReadAndGsmDirectAT_NeedTheirInterfaceOpened()
        Using f = ShowWindow()
            Find(Of TabControl)(f, "TabControl1").SelectedTab = Find(Of TabPage)(f, "TabPage7")
            m_Messages.Clear()
            Find(Of Button)(f, "Button5").PerformClick()
            Find(Of TabControl)(f, "TabControl1").SelectedTab = Find(Of TabPage)(f, "TabPage3")
            Find(Of Button)(f, "butCSPROD_GSM_SendAT4").PerformClick()
            Assert.Equal({"BITxxRMInterface is not open", "GSMInterface is not open"}, m_Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OpenWithNoInterfaceChecked_TriesNothingAndSavesNothing()
        Using f = ShowWindow()
            ' The saved port is set to "5" first. The assertion at the end can then show that the
            ' failed open wrote nothing.
            SEUTILS.CRegistry.SetValue(SEUTILS.CRegistry.ERegistry.DEFAULT_COM_PORT, "5")
            Find(Of TextBox)(f, "txtCOMBaudRate").Text = "9600"
            Find(Of ComboBox)(f, "cbbCOMPortsHandshake").Text = "None"
            Dim toolStrip = Find(Of ToolStrip)(f, "ToolStrip1")
            toolStrip.Items("cboInterfaceList").Text = "RS232 - /dev/ttyUSB0"
            m_Messages.Clear()
            toolStrip.Items("tsbuttOpenConnection").PerformClick()
            ' Gives the timer time to close the box and record its text.
            Pump(200)
            Assert.Equal({"Select a Valid Interface"}, m_Messages)
            Assert.Equal("5", SEUTILS.CRegistry.GetValue(SEUTILS.CRegistry.ERegistry.DEFAULT_COM_PORT).ToString)
        End Using
    End Sub

    <Fact>
    Public Sub WakeupDialog_StaysOpenOnABadValue_AndReturnsTheFieldsOnOK()
        ' A fresh CInterfaces with nothing open is enough here, because only the dialog's
        ' validation and properties are exercised.
        Using d As New frmConfigureWorTelecommand(New CInterfaces(), Nothing)
            d.BuildingPassword = "1234"
            d.RadioPreampleDuration = 5500
            d.Show()
            Pump(100)
            ' 0x100 = 256 does not fit the Byte that RadioChannel returns. The OK click must show
            ' a message and leave the dialog open.
            Find(Of TextBox)(d, "txtCH").Text = "0x100"
            Find(Of Button)(d, "OK_Button").PerformClick()
            Assert.Equal("Invalid Channel Value", m_Messages.Single())
            Assert.True(d.Visible)

            Find(Of TextBox)(d, "txtCH").Text = "0x1F"
            ' Text in the "0x" form is read as hex, so 0x0040 gives 40h.
            Find(Of TextBox)(d, "txtWOR_EndOffset").Text = "0x0040"
            Find(Of RadioButton)(d, "rdbWORuseSerial").Checked = True
            Find(Of TextBox)(d, "txtUpdateRTCC_ForceTimeStampYEAR").Text = "2030"
            Find(Of Button)(d, "OK_Button").PerformClick()
            Assert.Equal(DialogResult.OK, d.DialogResult)
            Assert.Equal(CByte(&H1F), d.RadioChannel)
            Assert.Equal(&H40US, d.TcDeviceAddressEndOffset)
            ' Fields not touched on screen come back exactly as they were set before Show.
            Assert.Equal(5500, d.RadioPreampleDuration)
            Assert.Equal("1234", d.BuildingPassword)
            Assert.Equal(CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SERIAL, d.WakeupMode)
            Assert.Equal(2030, d.UpdateRTCC_ForceDateValue.Year)
        End Using
    End Sub

    <Fact>
    Public Sub Wsl868Open_DisablesOpenUntilClose()
        Using f = ShowWindow()
            Find(Of RadioButton)(f, "rdbInterfaceWSL868").Checked = True
            Find(Of TextBox)(f, "txtCOMBaudRate").Text = "9600"
            Find(Of ComboBox)(f, "cbbCOMPortsHandshake").Text = "None"
            Dim toolStrip = Find(Of ToolStrip)(f, "ToolStrip1")
            toolStrip.Items("cboInterfaceList").Text = "RS232 - /dev/ttyUSB0"
            Dim open = toolStrip.Items("tsbuttOpenConnection")
            open.PerformClick()
            Pump(200)
            ' Opening the WSL868 fills the channel box from the dongle, written in "0x" hex.
            Assert.Equal("0x05", Find(Of TextBox)(f, "txtCH").Text)
            Assert.False(open.Enabled)
            ' The close click re-enables Open at once, with no pumping needed.
            toolStrip.Items("tsbuttCloseConnection").PerformClick()
            Assert.True(open.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub WakeupDialog_WakeupTimeWrittenIsReadBack()
        ' The dongle is opened with a wake-up time of 300, so 5500 is read back only if written.
        Dim ci = WakeUpTests.OpenDongle()
        Try
            Using d As New frmConfigureWorTelecommand(ci, Nothing)
                d.BuildingPassword = ""
                d.RadioPreampleDuration = 5500
                d.Show()
                Pump(100)
                ' The text box is emptied between the two clicks, so the 5500 shown afterwards was
                ' put there by the second button and is not text left over from the first.
                Find(Of Button)(d, "Button12").PerformClick()
                Find(Of TextBox)(d, "txtWSL868_WakeupTime").Text = ""
                Find(Of Button)(d, "Button14").PerformClick()
                ' m_Messages belongs to this test's own instance, so it needs no Clear before this
                ' check.
                Assert.Empty(m_Messages)
                Assert.Equal("5500", Find(Of TextBox)(d, "txtWSL868_WakeupTime").Text)
            End Using
        Finally
            ci.CloseConnection()
        End Try
    End Sub

End Class
