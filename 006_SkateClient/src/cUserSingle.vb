''' <summary>
''' The user of a single-user client: the Windows user's stored profile (users\&lt;login&gt;.xml). When
''' there is no profile yet, the account is activated at the server and the profile stored.
''' </summary>
Public Class cUserSingle
    Inherits cUser

    ''' <summary>
    ''' With no pData the stored profile is loaded, or, when there is none, the login dialog asks
    ''' for the credentials to activate. With pData the account given is activated.
    ''' </summary>
    Public Overrides Function Login(Optional ByRef pData As cActivationData = Nothing) As Boolean

        UserFileName = SystemInformation.UserName & ".xml"
        UserFilePath = gobjSettings.UsersDirectory & UserFileName

        If pData Is Nothing AndAlso LoadFile(UserFilePath) Then
            NoUserFile = False
            LoggedIn = True
            ChangedLogin()
            Return True
        End If

        NoUserFile = True

        If pData Is Nothing Then pData = GetLogin()
        If pData.Cancelled Then Return False

        If Not ActivateAccount(pData) Then Return False

        NoUserFile = False
        ChangedLogin()
        Return True

    End Function

    Public Overrides Sub Logout()

        If Not LoggedIn Then Exit Sub

        LoggedIn = False
        ChangedLogin()

    End Sub

    ''' <summary>
    ''' Activates the account given as a new user; returns Nothing, and keeps this user, when that
    ''' fails.
    ''' </summary>
    Public Overrides Function ChangeLogin(Optional ByRef pData As cActivationData = Nothing) As cUser

        Dim objUser As New cUserSingle

        If pData Is Nothing Then pData = GetLogin()
        If pData.Cancelled Then Return Nothing

        If Not objUser.Login(pData) Then Return Nothing

        Logout()
        Return objUser

    End Function

End Class
