Imports System.Text.RegularExpressions

''' <summary>The jobs of AOARService over HTTP, as 001's ArchiveRestore page calls them.</summary>
Public Class ArchiveRestoreTests
    Implements IClassFixture(Of ServiceFixture)

    ''' <summary>
    ''' The archive database has the live name plus "ARK", for example "ARLive" and "ARLiveARK", and
    ''' the jobs move rows between the two.
    ''' </summary>
    Private Const Live As String = ServiceFixture.Db
    Private Const Ark As String = ServiceFixture.Db & "ARK"
    Private ReadOnly f As ServiceFixture

    Public Sub New(fixture As ServiceFixture)
        f = fixture
    End Sub

    ''' <summary>
    ''' Adds a contact with one billing address to the live database and returns the contact id, so
    ''' the client-level jobs have a client to move.
    ''' </summary>
    Private Function NewClient() As Guid
        Dim id = Guid.NewGuid()
        f.Exec(Live, "INSERT INTO contact (contact_id, first_name, last_name, clc_contact_name_display) VALUES (@p0, @p1, @p2, @p3)", id, "Ann", "Lee", "Lee, Ann")
        f.Exec(Live, "INSERT INTO address (address_id, contact_id, billing_flag) VALUES (@p0, @p1, 1)", Guid.NewGuid(), id)
        Return id
    End Function

    ''' <summary>
    ''' Each project gets exactly one "Design" phase, so AssertIn and AssertGone can check that the
    ''' project and phase tables always move together.
    ''' </summary>
    Private Function NewProject(client As Guid, number As String) As Guid
        Dim id = Guid.NewGuid()
        f.Exec(Live, "INSERT INTO project (project_id, project_number, project_name, contact_id, status) VALUES (@p0, @p1, @p2, @p3, 'Active')", id, number, "Project " & number, client)
        f.Exec(Live, "INSERT INTO project_phase (project_phase_id, project_id, phase_name) VALUES (@p0, @p1, 'Design')", Guid.NewGuid(), id)
        Return id
    End Function

    Private Function Status(op As String) As String
        ' Takes the StatusMessage value from the JSON reply. If the field is missing, the failed
        ' match gives "", so the assertion fails on the value instead of throwing.
        Return Regex.Match(f.Http.GetStringAsync(f.Url(op)).Result, """StatusMessage"":""([^""]*)""").Groups(1).Value
    End Function

    Private Sub AssertIn(database As String, project As Guid)
        Assert.Equal(1, f.Count(database, "project", "project_id", project))
        Assert.Equal(1, f.Count(database, "project_phase", "project_id", project))
    End Sub

    Private Sub AssertGone(database As String, project As Guid)
        Assert.Equal(0, f.Count(database, "project", "project_id", project))
        Assert.Equal(0, f.Count(database, "project_phase", "project_id", project))
    End Sub

    <Fact>
    Public Sub ArchiveByProject_MovesTheProjectToTheArchive()
        Dim p = NewProject(NewClient(), "AR-1")
        ' As these tests use it, pType "1" archives and "2" restores, and the job has finished by
        ' the time the POST returns.
        f.StartJob("1", "Project", p)
        AssertGone(Live, p)
        AssertIn(Ark, p)
        Assert.Equal("Done", Status("CheckStatus"))
    End Sub

    <Fact>
    Public Sub RestoreByProject_BringsTheProjectBack()
        Dim p = NewProject(NewClient(), "AR-2")
        f.StartJob("1", "Project", p)
        f.StartJob("2", "Project", p)
        AssertIn(Live, p)
        AssertGone(Ark, p)
    End Sub

    <Fact>
    Public Sub ArchiveAndRestoreByClient_MoveTheClientWithItsProjects()
        Dim c = NewClient()
        Dim p = NewProject(c, "AR-3")
        ' Archiving by client moves the contact along with its project, and restoring by client
        ' brings both back.
        f.StartJob("1", "Client", c)
        AssertGone(Live, p)
        AssertIn(Ark, p)
        Assert.Equal(0, f.Count(Live, "contact", "contact_id", c))
        Assert.Equal(1, f.Count(Ark, "contact", "contact_id", c))
        f.StartJob("2", "Client", c)
        AssertIn(Live, p)
        AssertGone(Ark, p)
        Assert.Equal(1, f.Count(Live, "contact", "contact_id", c))
        Assert.Equal(0, f.Count(Ark, "contact", "contact_id", c))
    End Sub

    <Fact>
    Public Sub ArchiveByProject_SkipsANumberAlreadyArchived()
        Dim c = NewClient()
        f.StartJob("1", "Project", NewProject(c, "AR-4"))
        Dim again = NewProject(c, "AR-4")
        ' An archived project already has the number AR-4, so this second project with the same
        ' number must stay in the live database.
        f.StartJob("1", "Project", again)
        AssertIn(Live, again)
    End Sub

    <Fact>
    Public Sub SetStatus_IsWhatGetStatusReads()
        ' The message goes in the query before the token, with the "&" that Url needs, and the
        ' POST body is empty.
        Dim r = f.Http.PostAsync(f.Url("SetStatus", "pMsg=Archiving%20now&"), New Net.Http.StringContent("")).Result
        Assert.True(r.IsSuccessStatusCode, r.Content.ReadAsStringAsync().Result)
        Assert.Equal("Archiving now", Status("GetStatus"))
    End Sub
End Class
