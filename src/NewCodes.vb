' Applies bundled tariff and procedure-code SQL scripts to the local database when the form is
' shown. It uses the SQLite file if it exists, otherwise an attached SQL Server Express file, and
' opens one transaction for the whole run. Each script is split into statements that run one by
' one on a single command, and each statement advances the progress bar. After the last script the
' transaction is committed and the application exits.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Public Class NewCodes
    ''' <summary>
    ''' Only one of the two transactions is ever started, and the other stays Nothing, which is how
    ''' the commit step picks the right one.
    ''' </summary>
    Private trans As SqlTransaction
    Private transLite As SQLiteTransaction

    Private Sub NewCodes_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' These are typed as Object so that the same late-bound calls work on either the SQLite or
        ' the SQL Server connection and command.
        Dim conn As Object
        Dim cmd As Object
        Me.Text = "New Codes - MSSQL"
        Dim stat As Boolean
        Dim strError As String = ""
        ' The SQLite file takes precedence, so SQL Server Express is used only when that file is
        ' absent.
        If File.Exists(Application.StartupPath + "\Database\lanveza.db3") Then
            Me.Text = "New Codes - SQLite"
            Dim strConn As String = "Data Source=" + Application.StartupPath + "\Database\lanveza.db3;Version=3;"

            conn = New SQLiteConnection(strConn)

            cmd = New SQLiteCommand
            Try
                conn.Open()
                ' Every script runs inside this single transaction, so nothing is committed until
                ' all scripts have run.
                transLite = conn.BeginTransaction()
                cmd.Connection = conn
                cmd.Transaction = transLite
                stat = True
            Catch ex As Exception
                strError = ex.Message
                stat = False
            End Try
        Else
            Dim strConn As String = "Data Source=localhost\SQLEXPRESS;" & _
                                        "AttachDbFilename=" + Application.StartupPath + "\Database\lanveza.mdf;" & _
                                        "Integrated Security=True;" & _
                                        "Connect Timeout=120;User Instance=False;MultipleActiveResultSets=True"
            conn = New SqlConnection(strConn)

            cmd = New SqlCommand
            Try
                conn.Open()
                trans = conn.BeginTransaction()
                cmd.Connection = conn
                cmd.Transaction = trans
                stat = True
            Catch ex As Exception
                strError = ex.Message
                stat = False
            End Try
        End If


        ' When the connection or transaction could not be opened, nothing has been changed: the
        ' error is shown and the form closes.
        If Not stat Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(strError, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        pb.Maximum = 17
        SetLabel("HSCODE - Circular No: 03/2017 - IMPOSITION OF NEW EXCISE DUTY CHANGES WILL TAKE EFFECT FROM 20 February 2017")

        ' The scripts run in this order, all on the same command and transaction.
        UpdateDatabase(cmd, My.Resources.UpdateHSCodeExciseDuty25022017)

        SetLabel("HSCODE - Circular No: 01/2018 - NOTIFICATION OF TARIFF CHANGES WILL TAKE EFFECT FROM 19 February 2018.")

        UpdateDatabase(cmd, My.Resources.UpdateHSCodeExciseDuty19022018)

        SetLabel("HSCODE - Circular No: 03/2019 - NOTIFICATION OF TARIFF CHANGES WILL TAKE EFFECT FROM 18 February 2019.")
        UpdateDatabase(cmd, My.Resources.UpdateHSCodeExciseDuty21022019)

        SetLabel("CPC - Circular No: 02/2020 - scope of SCHEME = 7000 to include IPT,INP and TNP declarations.")
        UpdateDatabase(cmd, My.Resources.InsertCPCCodeScheme7000Aug2020)

        SetLabel("CPC - Circular No: Nov/2020 - scope of INTERNATIONAL PERMIT EXCHANGE = 8000 to include INP and OUT declarations.")
        UpdateDatabase(cmd, My.Resources.InsertCPCCodeScheme8000Nov2020)

        SetLabel("HSCODE - Circular No: 02/2021 - NOTIFICATION OF TARIFF CHANGES WILL TAKE EFFECT FROM 16 February 2021.")
        UpdateDatabase(cmd, My.Resources.UpdateHSCodeExciseDuty17022021)

        SetLabel("HSCODE - Circular No: 02/2023 - NOTIFICATION OF TARIFF CHANGES WILL TAKE EFFECT FROM 14 February 2023, at 5.00 p.m.")
        UpdateDatabase(cmd, My.Resources.UpdateHSCodeExciseDuty14022023)

        If trans IsNot Nothing Then trans.Commit()
        If transLite IsNot Nothing Then transLite.Commit()
        conn.Close()
        conn = Nothing
        cmd = Nothing

        ' The label is repainted first, and then End terminates the whole application, so the form
        ' never waits for the user.
        lblFilename.Text = "Code Update Completed."
        Me.Refresh()
        End
    End Sub

    Private Sub UpdateDatabase(ByVal cmd As Object, ByVal strData As String)
        ' Splitting "A;B;" gives "A", "B" and an empty piece, so the empty piece is also executed.
        For Each line As String In strData.Split({";"c})
            ' A failing statement, including an empty piece, is caught and ignored, and the
            ' remaining statements still run.
            Try
                With cmd
                    .CommandText = line.Trim
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
            End Try
            ' The bar steps once for every piece, whether it succeeded or failed.
            pb.PerformStep()
        Next
    End Sub


    Private Sub SetLabel(ByVal strText As String)
        lblFilename.Text = "Updating " + strText + ". Please wait..."
        ' The updates run on the UI thread inside Shown, so Refresh forces the new text to paint
        ' before the next script blocks the form.
        Me.Refresh()
    End Sub

End Class
