' Applies a bundled SQL update script to the local database when the form is shown, then ends the
' application. If the SQLite file exists it is used; otherwise a SQL Server Express connection
' attaches the .mdf file. Either way, one transaction wraps every statement. UpdateDatabase runs
' the script piece by piece on that shared command, and the commit comes only after every piece
' has run.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.SQLite

Public Class LiveUpdate
    ''' <summary>
    ''' Only one of these two fields is set per run, by whichever branch opened the connection, so
    ''' the commit step checks each for Nothing.
    ''' </summary>
    Dim trans As SqlTransaction
    Dim transLite As SQLiteTransaction
    
    Private Sub LiveUpdate_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' These are declared as Object so the same late-bound calls work on either provider's
        ' connection and command.
        Dim conn As Object
        Dim cmd As Object
        Dim boolConnect As Boolean
        Dim errorMsg As String

        'deal with new database type
        If File.Exists(Application.StartupPath & "\Database\tecsystem.db3") Then
            Dim liteDBPath As String = "Data Source=" & Application.StartupPath & "\Database\tecsystem.db3;Version=3;UseSharedServer=true;"
            conn = New SQLiteConnection(liteDBPath)
            cmd = New SQLiteCommand

            Try
                conn.Open()
                transLite = conn.BeginTransaction
                cmd.Connection = conn
                cmd.Transaction = transLite
                boolConnect = True
            Catch ex As Exception
                errorMsg = ex.Message
                boolConnect = False
            End Try
        Else
            Dim msPath As String = "Data Source=localhost\SQLEXPRESS;AttachDbFilename=" & Application.StartupPath & "\Database\tecsystem.mdf;Integrated Security=True;Connect Timeout=120;User Instance=False;MultipleActiveResultSets=True"
            conn = New SqlConnection(msPath)
            cmd = New SqlCommand

            Try
                conn.Open()
                trans = conn.BeginTransaction
                cmd.Connection = conn
                cmd.Transaction = trans
                boolConnect = True
            Catch ex As Exception
                errorMsg = ex.Message
                boolConnect = False
            End Try
        End If

        ' If opening fails, the error is shown, the form closes and no statements run.
        If Not boolConnect Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(errorMsg, "Live Update", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        ' UpdateDatabase steps the bar once per piece of the split script, including any empty
        ' piece after a final semicolon.
        pb.Maximum = 17
        SetLabel("HSCODE - Circular No:  25 February 2013 - NOTIFICATION OF TARIFF CHANGES")
        UpdateDatabase(cmd, My.Resources.UpdateHSCodeExciseDuty25022013)

        If Not trans Is Nothing Then
            trans.Commit()
        End If

        If Not transLite Is Nothing Then
            transLite.Commit()
        End If

        conn.Close()
        conn = Nothing
        cmd = Nothing

        MessageBox.Show("Code Update Completed", "Live Update", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End
    End Sub

    Private Sub UpdateDatabase(ByVal cmd As Object, ByVal strData As String)
        ' Splitting on every semicolon turns "A;B;" into three pieces, the last one empty. Each
        ' piece runs inside the shared transaction, and a failing piece is ignored so later pieces
        ' still run.
        For Each strLine As String In strData.Split(";")
            Try
                With cmd
                    .CommandText = strLine.Trim
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
            End Try
            pb.PerformStep()
        Next
    End Sub

    Private Sub SetLabel(ByVal strText As String)
        lblFilename.Text = "Updating " & strText & ". Please wait..."
        ' Refresh repaints the label now, because the updates run on the UI thread and would
        ' otherwise block painting.
        Me.Refresh()
    End Sub

End Class
