''' <summary>
''' The user of a communal client: whoever logs in through the login dialog. A stored profile
''' (users\&lt;RHAID&gt;.xml) is checked at the server; a first login activates the account. The
''' communal inactivity timer logs the user out.
''' </summary>
Public Class cUserCommunal
    Inherits cUser

    Public Overrides Function Login(Optional ByRef pData As cActivationData = Nothing) As Boolean

        If pData Is Nothing Then pData = GetLogin()
        If pData.Cancelled Then Return False

        UserFileName = pData.RHAID & ".xml"
        UserFilePath = gobjSettings.UsersDirectory & UserFileName

        If LoadFile(UserFilePath) Then
            If Not ValidateCredentials(WSURL, pData.RHAID, pData.Password) Then
                MessageBox.Show("Login failed for the credentials entered.", "GaltaTec")
                Clear()
                Return False
            End If
            LoggedIn = True
        Else
            If Not ActivateAccount(pData) Then
                Clear()
                Return False
            End If
        End If

        NoUserFile = False
        ChangedLogin()
        Return True

    End Function

    ''' <summary>
    ''' The profile stays on disk for the next login; the user in memory is cleared.
    ''' </summary>
    Public Overrides Sub Logout()

        If Not LoggedIn Then Exit Sub

        Clear()
        ChangedLogin()

    End Sub

    ''' <summary>
    ''' Logs the account given in as a new user and logs this one out; returns Nothing, and keeps
    ''' this user, when the login fails.
    ''' </summary>
    Public Overrides Function ChangeLogin(Optional ByRef pData As cActivationData = Nothing) As cUser

        Dim objUser As New cUserCommunal

        If Not objUser.Login(pData) Then Return Nothing

        Logout()
        Return objUser

    End Function

End Class
