' Stand-in for the maker's database sync client library (Ralvaria.DatabaseSyncClient): the docked
' window that logs what the sync does.
Imports Ralvaria.Utilities
Imports WeifenLuo.WinFormsUI.Docking

Namespace Ralvaria.DatabaseSyncClient

    Public Class frmUpdateLists
        Inherits DockContent
        Private Const MAX_CHARS As Integer = 200000
        Private ReadOnly txtLog As TextBox
        Private ReadOnly m_lstPending As New List(Of String)

        Public Sub New()
            Text = "Update Lists"
            HideOnClose = True
            ClientSize = New Size(360, 400)
            txtLog = New TextBox With {.Name = "txtLog", .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical,
                                       .WordWrap = True, .Dock = DockStyle.Fill, .BackColor = SystemColors.Window}
            Controls.Add(txtLog)
        End Sub

        ''' <summary>Appends "&lt;time&gt; &lt;message&gt;". Safe from any thread; kept until the window has a handle.</summary>
        Public Sub WriteMessage(sMsg As String, eLevel As LOG_LEVEL)
            Dim sPrefix = If(eLevel = LOG_LEVEL.ERROR_MSG, "ERROR: ", If(eLevel = LOG_LEVEL.WARNING_MSG, "WARNING: ", ""))
            AppendLine(DateTime.Now.ToString("HH:mm:ss") & " " & sPrefix & sMsg)
        End Sub

        Friend Sub AppendLine(sLine As String)
            SyncLock m_lstPending
                If Not IsHandleCreated Then
                    m_lstPending.Add(sLine)
                    Return
                End If
            End SyncLock
            If InvokeRequired Then
                Try
                    BeginInvoke(New Action(Of String)(AddressOf AppendLine), sLine)
                Catch ex As Exception
                    ' the window is going away
                End Try
                Return
            End If
            If txtLog.TextLength > MAX_CHARS Then txtLog.Text = txtLog.Text.Substring(txtLog.TextLength - MAX_CHARS \ 2)
            txtLog.AppendText(sLine & vbCrLf)
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            Dim lst As List(Of String)
            SyncLock m_lstPending
                lst = New List(Of String)(m_lstPending)
                m_lstPending.Clear()
            End SyncLock
            For Each s In lst
                txtLog.AppendText(s & vbCrLf)
            Next
        End Sub
    End Class
End Namespace
