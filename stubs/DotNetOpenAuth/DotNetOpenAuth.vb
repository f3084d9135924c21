' Stand-in for DotNetOpenAuth, the OAuth 2 library under Google's sign-in client, which no package
' registry here serves. It holds only the authorization state and the error that the program and
' the Google sign-in stand-in use.
Namespace Global.DotNetOpenAuth.OAuth2

    Public Interface IAuthorizationState
        Property AccessToken As String
        Property RefreshToken As String
        ReadOnly Property Scope As HashSet(Of String)
    End Interface

    Public Class AuthorizationState
        Implements IAuthorizationState

        Public Sub New(Optional ByVal scopes As IEnumerable(Of String) = Nothing)
            If scopes IsNot Nothing Then Scope.UnionWith(scopes)
        End Sub

        Public Property AccessToken As String Implements IAuthorizationState.AccessToken
        Public Property RefreshToken As String Implements IAuthorizationState.RefreshToken
        Public ReadOnly Property Scope As New HashSet(Of String) Implements IAuthorizationState.Scope
    End Class
End Namespace

Namespace Global.DotNetOpenAuth.Messaging

    Public Class ProtocolException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
