Imports System.IO

Namespace Global.SEUTILS

    ''' <summary>
    ''' The trace log every driver and CInterfaces write to. Lines are kept while EnableLogging is on,
    ''' appended to the file named by SetLogFilename while LogOnFile is on, and listed in the
    ''' trace-log window opened with OpenFormTraceLog.
    ''' </summary>
    Public Class CLogManager

        ''' <summary>Low-level driver lines go into m_aMessageLog only while this is set.</summary>
        Public Shared g_LowLevelEnableLog As Boolean = False
        ''' <summary>Low-level driver lines (t_MESSAGE), shared by all comm ports; lock SyncRoot.</summary>
        Public Shared m_aMessageLog As New ArrayList

        Public Enum e_MESSAGE_LEVEL
            DEV_DEBUG
            DEBUG_MID
            INFO
            Normal
            NOTICE
            USER
            ERR
            EXCEPTION
            Exceptional
            Fatal_Error
        End Enum

        Public Enum e_MESSAGE_TYPE
            RX
            TX
            RECV
            SEND
            USER
            USER_MESSAGE
            UserAlert
            DebugInfoDetail
            DebugInfoCriticalDetail
            MBUS_BYTEARRAY
            [ERROR]
            EXCEPTION
            EXCEPTION_ENCOUNTERED
            SystemException
        End Enum

        Public Structure t_MESSAGE
            Public strComPort As String
            Public strMessage As String
            Public eLevel As e_MESSAGE_LEVEL
            Public eType As e_MESSAGE_TYPE
            Public daTimestamp As Date
            Public eForeColor As Color
            Public eBackColor As Color
        End Structure

        Private m_Lines As New List(Of String)
        Private m_strLogFilename As String = ""
        Private m_frmTraceLog As Form
        Private m_lstTraceLog As ListBox

        ''' <summary>True: lines are listed oldest first; callers writing blocks keep that order.</summary>
        Public Property ConologicSort As Boolean = True
        Public Property EnableLogging As Boolean = True
        Public Property LogOnFile As Boolean = False

        Public WriteOnly Property SetLogFilename As String
            Set(ByVal value As String)
                m_strLogFilename = value
            End Set
        End Property

        ''' <summary>
        ''' One trace line: time, source and text; au8Payload, when given with boIsTMTCPacket, is
        ''' appended in hex. The colours and the level are kept for the window only.
        ''' </summary>
        Public Sub TraceLogMessage(ByVal daTimestamp As Date, ByVal strSource As String, ByVal strMessage As String, ByVal eForeColor As Color, ByVal boUseBackColor As Boolean, ByVal eBackColor As Color, ByVal iLevel As Integer, Optional ByVal boIsTMTCPacket As Boolean = False, Optional ByVal au8Payload() As Byte = Nothing)
            Dim strLine As String = daTimestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & strSource & "] " & strMessage
            If boIsTMTCPacket And Not IsNothing(au8Payload) Then strLine &= " " & CUtils.ByteArrayToHexString(au8Payload)
            SyncLock m_Lines
                If EnableLogging Then
                    m_Lines.Add(strLine)
                    ShowLine(strLine)
                End If
                If LogOnFile And m_strLogFilename <> "" Then
                    Try
                        File.AppendAllText(m_strLogFilename, strLine & Environment.NewLine)
                    Catch ex As Exception
                        Debug.Print("Trace log file: " & ex.Message)
                    End Try
                End If
            End SyncLock
        End Sub

        Public Sub TraceException(ByVal ex As Exception, ByVal boShowMessage As Boolean)
            TraceLogMessage(Now, "EXCEPTION", ex.Message & " " & ex.StackTrace, Color.Red, False, Color.White, 0)
            If boShowMessage Then MessageBox.Show(ex.Message, "Exception")
        End Sub

        ''' <summary>
        ''' Shows the trace-log window listing every kept line; new lines are added while it is open.
        ''' </summary>
        Public Sub OpenFormTraceLog(ByVal owner As Form)
            If IsNothing(m_frmTraceLog) OrElse m_frmTraceLog.IsDisposed Then
                m_frmTraceLog = New Form With {.Text = "Trace Log", .Width = 800, .Height = 500}
                m_lstTraceLog = New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True}
                m_frmTraceLog.Controls.Add(m_lstTraceLog)
                SyncLock m_Lines
                    m_lstTraceLog.Items.AddRange(m_Lines.ToArray)
                End SyncLock
            End If
            m_frmTraceLog.Show(owner)
        End Sub

        Public Sub CloseFormTraceLog(ByVal owner As Form)
            If Not IsNothing(m_frmTraceLog) AndAlso Not m_frmTraceLog.IsDisposed Then m_frmTraceLog.Close()
            m_frmTraceLog = Nothing
        End Sub

        Private Sub ShowLine(ByVal strLine As String)
            Dim frm As Form = m_frmTraceLog
            If IsNothing(frm) OrElse frm.IsDisposed OrElse Not frm.IsHandleCreated Then Return
            frm.BeginInvoke(Sub() m_lstTraceLog.Items.Add(strLine))
        End Sub

    End Class

End Namespace
