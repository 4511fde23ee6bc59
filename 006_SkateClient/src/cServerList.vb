''' <summary>
''' Keeps the client's servers in an array that grows by one element on each Add, and remembers
''' which server is the default. Add builds each cServer itself. Lookups go by array position or by
''' a linear scan on server ID.
''' </summary>
Public Class cServerList

   ''' <summary>
   ''' Stays Nothing until the first Add.
   ''' </summary>
   Private maServers() As cServer
   Private mobjDefaultServer As cServer

   Public ReadOnly Property Count() As Integer
      Get

         'return the number of items in the list
         Try
            ' Length throws while the array is still Nothing, and the catch turns that into 0.
            Return maServers.Length
         Catch ex As Exception
            Return 0
         End Try

      End Get
   End Property

   Public Property DefaultServer() As cServer
      Get
         Return mobjDefaultServer
      End Get
      Set(ByVal Value As cServer)
         mobjDefaultServer = Value
      End Set
   End Property

   Public Function Add(ByVal pServerName As String, ByVal pServerID As Integer, ByVal pMachineName As String, ByVal pUploadDir As String, ByVal pIsDefault As Boolean, ByVal pFaxCertEquipped As Boolean) As cServer

      Dim lLen As Integer
      Dim lobjServer As New cServer(pServerName, pServerID, pMachineName, pUploadDir, pIsDefault, pFaxCertEquipped)

      Try
         'get the current length of the array
         lLen = Count

         'size the array to hold one more cServer object
         ReDim Preserve maServers(lLen)

         'set a refernce to it in the new element of the array
         maServers(lLen) = lobjServer
         ' A later server flagged as default replaces an earlier one, so the last default added
         ' wins; if none is flagged the property stays Nothing unless set directly.
         If lobjServer.IsDefault Then
            mobjDefaultServer = lobjServer
         End If

         Return lobjServer
      Catch ex As Exception
         Return Nothing
      End Try

   End Function

   Public Function Item(ByVal Index As Integer) As cServer
      Try
         ' An index outside 0 to Count-1, or an empty list, gives Nothing instead of an exception.
         Return maServers(Index)
      Catch ex As Exception
         Return Nothing
      End Try
   End Function

   Public Function ItemByServerID(ByVal pServerID As Integer) As cServer
      Dim i As Integer = 0

      Dim lc As Integer = Count

      If lc > 0 Then
         For i = 0 To lc - 1
            ' The first matching ID is returned, so with duplicate IDs the later servers are not
            ' reachable here.
            If maServers(i).ServerID = pServerID Then
               Return maServers(i)
            End If
         Next
      End If
      Return Nothing
   End Function

   Public Function Exists(ByVal pServerID As Integer) As Boolean
      Dim i As Integer = 0
      Dim lc As Integer = Count

      Try

         If lc > 0 Then
            For i = 0 To lc - 1
               If maServers(i).ServerID = pServerID Then
                  ' The loop continues after a match; when nothing matches, the function's
                  ' implicit default of False is returned.
                  Exists = True
               End If
            Next
         Else
            Exists = False
         End If

      Catch ex As Exception
         Exists = False
      End Try
   End Function

End Class
