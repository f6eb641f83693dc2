' Handles a single voting step for the signed-in voter, with a small built-in data access layer
' over a local Access database. Page_Load first reads the voter's voted flag. If the request
' carries action=vote, it claims the vote by updating that flag and then stores the chosen
' candidate; if storing fails, it resets the flag. The candidate list is loaded only for voters
' who have not voted. All helpers share one connection and one command, and parameters stay on the
' command until they are cleared.
Imports system.data.oledb
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.OleDb.OleDbCommand
Imports System.Data.OleDb.OleDbDataReader
Imports System.Data.OleDb.OleDbDataAdapter
Imports system.web
Imports system.web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.BaseValidator
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail.MailMessage
Public Class users_vote

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Header_html1 As header_html
    Protected WithEvents Header1 As header
    Protected mesg_out As String
    ''' <summary>
    ''' Holds the non-deleted candidate rows, filled only when the stored voted value is 0.
    ''' </summary>
    Protected dt_list As New datatable()
    Protected vote_out As Integer = 0
    Protected dr1 As System.Data.DataRow
    ''' <summary>
    ''' Starts True, and Page_Load sets it False on each path that ends with a final message.
    ''' </summary>
    Protected flag As Boolean = True
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Index 0 is never used; each ? placeholder is bound by position from the values given
            ' to set_params.
            Dim query(4) As String
            query(1) = " SELECT * FROM candidate WHERE deleted = 0"
            query(2) = " INSERT INTO vote_master(voter_id,c_id) VALUES(?,?)"
            query(3) = " SELECT voted FROM voter_master WHERE voter_id =?"
            ' Changes a row only when voted differs from the new value, so setting it to 1
            ' succeeds once per voter, and a repeat or concurrent submission affects 0 rows.
            query(4) = " UPDATE voter_master SET voted=? WHERE voter_id =? AND voted <> ?"

            set_params(Session("user_id"))
            vote_out = db_exec_scalar(query(3))
            comm.Parameters.Clear()

            If vote_out = "1" Then
                flag = False
                mesg_out = "You have already vote.You cannot vote again."
                Exit Sub
                End If

            If Request.QueryString("action") = "vote" Then
                set_params(1, Session("user_id"), 1)
                ' A result of 1 means this request made the claim; a result of 0 goes to the
                ' already-voted branch.
                If db_exec(query(4)) = 1 Then
                    set_params(Session("user_id"), Request.Form("c_id"))
                    If db_exec(query(2)) = 1 Then
                        comm.Parameters.Clear()
                        flag = False
                        mesg_out = "Your vote submitted successfully."
                    Else
                        ' No vote row was stored, so the vote is given back.
                        set_params(0, Session("user_id"), 0)
                        db_exec(query(4))
                        comm.Parameters.Clear()
                        mesg_out = "Your vote was not submitted."
                    End If
                Else
                    comm.Parameters.Clear()
                    flag = False
                    mesg_out = "You have already vote.You cannot vote again."
                    Exit Sub
                End If
            End If

            If vote_out = "0" Then
                db_fill_table(dt_list, query(1))
                End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears any earlier parameters and then adds them in argument order; for example (1, user, 1)
    ''' binds voted=1, voter_id=user and voted&lt;&gt;1.
    ''' </summary>
    Private Sub set_params(ByVal ParamArray values() As Object)
        comm.Parameters.Clear()
        For Each value As Object In values
            comm.Parameters.AddWithValue("?", value)
        Next
    End Sub

    ''' <summary>
    ''' Field initializers run before the constructor body, so New(connstring) replaces this
    ''' default.
    ''' </summary>
    Private cs As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + Server.MapPath("voting.mdb") + ";"
    Sub New()
        initialise()
    End Sub

    Sub New(ByVal connstring As String)
        cs = connstring
        initialise()
    End Sub

    Private Sub initialise()
        conn = New OleDbConnection(cs)
        comm = New OleDbCommand("", conn)
        da = New OleDbDataAdapter("", conn)
    End Sub

    Dim conn As OleDbConnection
    Dim comm As OleDbCommand
    Dim dr As OleDbDataReader
    Dim da As OleDbDataAdapter

    Public Sub openconn()
        If conn.State <> ConnectionState.Open Then
            conn.Open()
        End If
    End Sub

    ''' <summary>
    ''' Closes any reader left open by db_exec_reader before closing the connection.
    ''' </summary>
    Public Sub closeconn()

        If Not dr Is Nothing Then
            If dr.IsClosed = False Then
                dr.Close()
            End If
        End If

        If conn.State <> ConnectionState.Closed Then
            conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of rows affected; if an exception is swallowed, the function falls
    ''' through and returns 0, which callers read as nothing changed.
    ''' </summary>
    Public Function db_exec(ByVal query As String) As Integer
        Try
            openconn()
            comm.commandtext = query
            Return comm.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            closeconn()
        End Try
    End Function

    Public Function db_exec_scalar(ByVal query As String) As Object
        Try
            openconn()
            comm.commandtext = query
            Return comm.ExecuteScalar()
        Catch ex As Exception
        Finally
            closeconn()
        End Try

    End Function

    ''' <summary>
    ''' Leaves the connection open so dr can still be read; closeconn releases both.
    ''' </summary>
    Public Sub db_exec_reader(ByVal query As String)
        Try
            openconn()
            comm.commandtext = query
            dr = comm.ExecuteReader()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Does not open the connection, because Fill opens a closed connection and closes it again;
    ''' the command's current parameters are used.
    ''' </summary>
    Public Sub db_fill_table(ByRef dt As DataTable, ByVal query As String)
        Try
            comm.CommandText = query
            da.SelectCommand = comm
            da.Fill(dt)
        Catch ex As Exception
        End Try

    End Sub
End Class
