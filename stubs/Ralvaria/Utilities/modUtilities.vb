' Stand-in for the maker's utilities library (Ralvaria.Utilities): enums, null helpers and the database setup dialog.
Namespace Ralvaria.Utilities

    Public Enum DB_TYPES
        SQLite = 1
        SQLServer = 2
    End Enum

    Public Enum LOG_LEVEL
        DEBUG_MSG
        INFO_MSG
        WARNING_MSG
        ERROR_MSG
    End Enum

    Public Module modUtilities
        Public objDBInfo As New cDBInfo

        Public Function NullToString(o As Object, Optional sDefault As String = "") As String
            If o Is Nothing OrElse IsDBNull(o) Then Return sDefault
            Return o.ToString()
        End Function

        Public Function NullToInteger(o As Object) As Integer
            If o Is Nothing OrElse IsDBNull(o) Then Return 0
            Dim d As Double
            Return If(Double.TryParse(o.ToString(), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d), CInt(d), 0)
        End Function

        Public Function GetExceptionText(ex As Exception, iMaxLines As Integer) As String
            Dim lines = ex.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Return String.Join(vbCrLf, lines.Take(iMaxLines))
        End Function
    End Module

    ''' <summary>
    ''' Edits a connection string and connection type in a small modal dialog.
    ''' </summary>
    Public Class cDBInfo
        Public Function ShowSetDialogInfo(ByRef sConn As String, ByRef iConnType As Integer) As Boolean
            Using frm As New Form With {.Text = "Database Setup", .FormBorderStyle = FormBorderStyle.FixedDialog, .ClientSize = New Size(420, 110), .StartPosition = FormStartPosition.CenterParent}
                Dim txtConn As New TextBox With {.Left = 10, .Top = 10, .Width = 400, .Text = sConn}
                Dim cboType As New ComboBox With {.Left = 10, .Top = 40, .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
                cboType.Items.AddRange({DB_TYPES.SQLite.ToString(), DB_TYPES.SQLServer.ToString()})
                cboType.SelectedIndex = If(iConnType = DB_TYPES.SQLServer, 1, 0)
                Dim btnOK As New Button With {.Text = "OK", .Left = 250, .Top = 75, .DialogResult = DialogResult.OK}
                Dim btnCancel As New Button With {.Text = "Cancel", .Left = 335, .Top = 75, .DialogResult = DialogResult.Cancel}
                frm.Controls.AddRange({txtConn, cboType, btnOK, btnCancel})
                frm.AcceptButton = btnOK
                frm.CancelButton = btnCancel
                If frm.ShowDialog() <> DialogResult.OK Then Return False
                sConn = txtConn.Text
                iConnType = If(cboType.SelectedIndex = 1, DB_TYPES.SQLServer, DB_TYPES.SQLite)
                Return True
            End Using
        End Function
    End Class
End Namespace
