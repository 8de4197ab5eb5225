' A form that holds a shared API object and a table picker, and ignores picker changes until the
' form has loaded.
Imports Ralvaria.Utilities

Public Class frmDatabaseView
    ''' <summary>
    ''' Stays True through construction, so index changes raised before Load return early.
    ''' </summary>
    Private m_bLoading As Boolean = True
    Private m_sharedAPI As XPEAPIAndDatabaseInterface = Nothing
    Public Sub New(api As XPEAPIAndDatabaseInterface)
        InitializeComponent()
        m_sharedAPI = api
    End Sub


    Private Sub frmDatabaseView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The flag is cleared before the first entry is selected, so that selection reaches the
        ' handler.
        m_bLoading = False
        cboTable.SelectedIndex = 0
    End Sub

    Private Sub cboTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTable.SelectedIndexChanged
        If (m_bLoading) Then
            Return
        End If
        If (cboTable.Text = "maps") Then
        ElseIf (cboTable.Text = "muster_maps") Then
        ElseIf (cboTable.Text = "muster_map_objects") Then
        End If
    End Sub
End Class
