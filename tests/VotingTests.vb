Imports System.Net.Http
Imports Mono.Data.Sqlite
Imports Xunit

' Runs against the site that "./run.sh test" starts, on rows of src/voting.mdb that it makes itself.
Public Class VotingTests
    ''' <summary>
    ''' Checked with Assert.Contains, so it must match the page's message character for character,
    ''' wording and spacing included.
    ''' </summary>
    Private Const Refusal As String = "You have already vote.You cannot vote again."
    Private ReadOnly site As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/"
    ''' <summary>
    ''' The default handler keeps cookies, so the session cookie set by login.aspx goes with later
    ''' requests in the same test.
    ''' </summary>
    Private ReadOnly client As New HttpClient()

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test starts with candidates 901 and 902 (the
    ''' one flagged 1) and voters 911 and 912, with no votes by 911 to 913.
    ''' </summary>
    Sub New()
        Sql("DELETE FROM candidate WHERE c_id IN (901, 902); DELETE FROM voter_master WHERE voter_id IN (911, 912);" &
            "DELETE FROM vote_master WHERE voter_id IN (911, 912, 913);" &
            "INSERT INTO candidate VALUES (901, 'Test candidate', 0), (902, 'Deleted candidate', 1);" &
            "INSERT INTO voter_master VALUES (911, 0), (912, 0)")
    End Sub

    ''' <summary>
    ''' Each call opens its own connection, and SQLite returns COUNT(*) as Int64, hence the 1L and
    ''' 0L comparisons.
    ''' </summary>
    Private Shared Function Sql(ByVal text As String) As Object
        Using conn As New SqliteConnection("Data Source=../../../../src/voting.mdb")
            conn.Open()
            Return New SqliteCommand(text, conn).ExecuteScalar()
        End Using
    End Function

    Private Function Post(ByVal page As String, ByVal name As String, ByVal value As String) As String
        Dim form As New FormUrlEncodedContent({New KeyValuePair(Of String, String)(name, value)})
        Return client.PostAsync(site & page, form).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Function Vote(ByVal c_id As String) As String
        Return Post("users_vote.aspx?action=vote", "c_id", c_id)
    End Function

    <Fact>
    Public Sub BallotListsCandidatesNotDeleted()
        Dim page = client.GetStringAsync(site & "users_vote.aspx").Result
        Assert.Contains("<form method=""post"" action=""users_vote.aspx?action=vote"">", page)
        Assert.Contains("<input type=""radio"" name=""c_id"" value=""901""> Test candidate", page)
        Assert.DoesNotContain("Deleted candidate", page)
    End Sub

    <Fact>
    Public Sub SignedInVoterVotes()
        ' HttpClient follows the redirect to users_vote.aspx, so the body returned is the ballot
        ' listing 901.
        Assert.Contains("value=""901""", Post("login.aspx", "user_id", "911"))
        Assert.Contains("Your vote was not submitted.", Post("users_vote.aspx?action=vote", "", ""))
        Dim page = Vote("901")
        Assert.Contains("Your vote submitted successfully.", page)
        Assert.DoesNotContain("<form", page)
        ' group_concat joins all of voter 911's c_id values with commas, so two votes would give
        ' 901,901 and fail.
        Assert.Equal("901", Sql("SELECT group_concat(c_id) FROM vote_master WHERE voter_id = 911"))
    End Sub

    <Fact>
    Public Sub SecondVoteIsRefused()
        Post("login.aspx", "user_id", "912")
        Vote("901")
        Dim page = client.GetStringAsync(site & "users_vote.aspx").Result
        Assert.Contains(Refusal, page)
        Assert.DoesNotContain("<form", page)
        Assert.Contains(Refusal, Vote("901"))
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM vote_master WHERE voter_id = 912"))
    End Sub

    <Fact>
    Public Sub UnknownVoterAndEmptySignInAreRefused()
        ' An empty user_id is neither stored nor redirected, so the login page itself, with its
        ' user_id field, comes back.
        Assert.Contains("name=""user_id""", Post("login.aspx", "user_id", ""))
        ' 913 is never inserted into voter_master, so this voter is unknown.
        Post("login.aspx", "user_id", "913")
        Assert.Contains(Refusal, Vote("901"))
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM vote_master WHERE voter_id = 913"))
    End Sub
End Class
