''' <summary>
''' User Settings of the tray menu: the user picks the server and team that captures go to. The
''' choice becomes the default server and team of the user's profile and is saved with it.
''' </summary>
Public Class frmUserSettings

    Private mflgLoading As Boolean = False

    ''' <summary>
    ''' Fills the lists from the current user, with the user's default server and team selected.
    ''' </summary>
    Public Sub Initialize()

        Dim ndx As Integer = 0
        Dim objServer As cServer

        mflgLoading = True
        cboServers.Items.Clear()

        For ndx = 0 To gobjCurrentUser.ServerList.Count - 1
            objServer = gobjCurrentUser.ServerList.Item(ndx)
            cboServers.Items.Add(objServer.ServerName)
            If objServer Is gobjCurrentUser.ServerList.DefaultServer Then cboServers.SelectedIndex = ndx
        Next

        If cboServers.SelectedIndex < 0 And cboServers.Items.Count > 0 Then cboServers.SelectedIndex = 0
        mflgLoading = False

        LoadTeams()

    End Sub

    Private Function SelectedServer() As cServer
        If cboServers.SelectedIndex < 0 Then Return Nothing
        Return gobjCurrentUser.ServerList.Item(cboServers.SelectedIndex)
    End Function

    Private Sub LoadTeams()

        Dim ndx As Integer = 0
        Dim objServer As cServer = SelectedServer()
        Dim objTeam As cTeam

        cboTeams.Items.Clear()
        If objServer Is Nothing Then Exit Sub

        For ndx = 0 To objServer.TeamList.Count - 1
            objTeam = objServer.TeamList.Item(ndx)
            cboTeams.Items.Add(objTeam.Description)
            If objTeam.IsDefault Then cboTeams.SelectedIndex = ndx
        Next

        If cboTeams.SelectedIndex < 0 And cboTeams.Items.Count > 0 Then cboTeams.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Makes the chosen server and team the defaults and saves the profile. The choice differs from
    ''' the home server or team when another one was flagged default before.
    ''' </summary>
    Public Function SaveSelection() As Boolean

        Dim ndx As Integer = 0
        Dim objServer As cServer = SelectedServer()
        Dim objTeam As cTeam

        If objServer Is Nothing Then Return False

        With gobjCurrentUser

            .UseHomeServer = (objServer Is .ServerList.DefaultServer)
            .LastUsedServer = objServer.ServerID

            For ndx = 0 To .ServerList.Count - 1
                .ServerList.Item(ndx).IsDefault = (.ServerList.Item(ndx) Is objServer)
            Next
            .ServerList.DefaultServer = objServer

            For ndx = 0 To objServer.TeamList.Count - 1
                objTeam = objServer.TeamList.Item(ndx)
                If ndx = cboTeams.SelectedIndex Then
                    .UseHomeTeam = objTeam.IsDefault
                    .LastUsedTeam = objTeam.TeamID
                End If
                objTeam.IsDefault = (ndx = cboTeams.SelectedIndex)
            Next

            Return .Save()

        End With

    End Function

    Private Sub cboServers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServers.SelectedIndexChanged
        If Not mflgLoading Then LoadTeams()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            If Not SaveSelection() Then
                MessageBox.Show("Your user settings could not be saved.", "GaltaTec")
            End If
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try

        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

End Class
