' Keeps a set of Hasp license logins, one per session key. Each login is held by a
' GardelixLoginItem that owns one Hasp object for a product id and feature id. GardelixLoginMgr
' adds items to a synchronized list, finds them by trimmed session key, and forwards LogIn and
' LogOut to the matching item. An item builds a localhost scope for its product, creates the Hasp
' for its feature and logs in, recording a status or error text in place of throwing. Logging out
' disposes the Hasp object, and the manager counts and lists only items whose login succeeded.
Imports System.Collections
Imports System.ComponentModel
#Region "Class  GardelixLoginItem"
Public Class GardelixLoginItem
    ''' <summary>
    ''' Created by LogInHasp1 and usable only while bHaspObject is True; LogoutHasp and DisPoseHasp
    ''' check that flag before touching it.
    ''' </summary>
    Dim oHasp As Aladdin.HASP.Hasp
    ''' <summary>
    ''' Becomes True as soon as the Hasp object is constructed, even if the login on it then fails,
    ''' so a later logout still disposes it.
    ''' </summary>
    Dim bHaspObject As Boolean = False
    Dim bLoggIn As Boolean = False
    ''' <summary>
    ''' Set to True only when LogoutHasp runs on an existing Hasp object; InitVars and every new
    ''' login attempt reset it to False.
    ''' </summary>
    Dim bLoggOut As Boolean = False
    ''' <summary>
    ''' Holds the message of the last failing step and is cleared at the start of every login
    ''' attempt.
    ''' </summary>
    Dim sLastError As String = ""
    Dim sLastInfo As String = ""
    Dim sProductIDx As String = ""
    Dim iFeatureIDx As Integer = 0
    Dim sLogin_User_Key As String = ""
    Dim sLogin_Session_Key As String = ""
    Dim sLogin_User_IP As String = ""
    Dim sLogin_Flag As String = ""

    Private Sub ClearLastStatus()
        On Error Resume Next
        sLastError = ""
        sLastInfo = ""
    End Sub

    Private Sub DisPoseHasp()
        On Error Resume Next
        If bHaspObject = True Then
            oHasp.Dispose()
            bHaspObject = False
        End If
    End Sub

    ''' <summary>
    ''' Calls Logout on the Hasp only if the login had succeeded, but disposes the Hasp object in
    ''' either case. With no Hasp object nothing changes, so IsLogOut keeps its previous value.
    ''' </summary>
    Private Sub LogoutHasp()
        On Error Resume Next
        If bHaspObject = True Then
            If bLoggIn = True Then
                oHasp.Logout()
            End If
            bLoggOut = True
            bLoggIn = False
            Call DisPoseHasp()
        End If
    End Sub

    ''' <summary>
    ''' Each nested Try names the failed step in sLastError: building the scope, the feature, the
    ''' Hasp object, or the login itself. A failure in an outer step skips every step inside it. A
    ''' login that returns any status other than StatusOk stores the status name as the error and
    ''' leaves IsLogIn False.
    ''' </summary>
    Private Sub LogInHasp1()
        Call ClearLastStatus()
        Dim hs2 As String = ""
        Dim oHaspStatus As Aladdin.HASP.HaspStatus
        Dim F As Aladdin.HASP.HaspFeature
        ' The flags are reset before any step runs, so a failure at any point leaves IsLogIn
        ' False.
        bHaspObject = False
        bLoggOut = False
        bLoggIn = False
        Try
            ' The scope limits the login to the license manager on localhost and to this item's
            ' product id.
            hs2 = GardelixScopes.LocalScopeWithProductId(sProductIDx)
            Try
                F = Aladdin.HASP.HaspFeature.FromFeature(iFeatureIDx)
                Try
                    oHasp = New Aladdin.HASP.Hasp(F)
                    bHaspObject = True
                    Try
                        ' A refused login comes back as a status checked here; the Catch below
                        ' handles only exceptions thrown by the call.
                        oHaspStatus = oHasp.Login(GardelixVendorCode.Code, hs2)
                        If oHaspStatus <> Aladdin.HASP.HaspStatus.StatusOk Then
                            sLastError = oHaspStatus.ToString
                        Else
                            bLoggIn = True
                            sLastInfo = oHaspStatus.ToString
                        End If
                    Catch ex As Exception
                        sLastError = "Error While Login : " & ex.Message.ToString.Trim & ""
                    End Try
                Catch ex As Exception
                    sLastError = "Error Creating Hasp with feature : " & ex.Message.ToString.Trim & ""
                End Try
            Catch ex As Exception
                sLastError = "Error Creating HaspFeature : " & ex.Message.ToString.Trim & ""
            End Try
        Catch ex As Exception
            sLastError = "Error getting LocalScopeWithProductID : " & ex.Message.ToString.Trim & ""
        End Try
    End Sub

    Public ReadOnly Property IsLogIn() As Boolean
        Get
            Return bLoggIn
        End Get
    End Property

    Public ReadOnly Property IsLogOut() As Boolean
        Get
            Return bLoggOut
        End Get
    End Property

    ''' <summary>
    ''' Logs in again with the ids already held, after InitVars has logged out and disposed any
    ''' earlier Hasp object. A blank product id or a negative feature id only sets LastError. For
    ''' example, product "  " with feature 3 fails the check because its trimmed length is 0.
    ''' </summary>
    Public Sub Login()
        Call InitVars()
        If sProductIDx.Trim.Length > 0 And iFeatureIDx >= 0 Then
            Call LogInHasp1()
        Else
            sLastError = "Invalid ProductId/FeatureId specification"
        End If
    End Sub

    ''' <summary>
    ''' Stores the given ids without the checks that Login() makes, then logs in. InitVars first
    ''' logs out any earlier Hasp object.
    ''' </summary>
    Public Sub Login(ByVal ProductId As String, ByVal FeatureID As Integer)
        On Error Resume Next
        Call InitVars()
        sProductIDx = ProductId
        iFeatureIDx = FeatureID
        Call LogInHasp1()
    End Sub

    Public Sub Logout()
        On Error Resume Next
        Call LogoutHasp()
    End Sub

    Public ReadOnly Property ProductId() As String
        Get
            Return sProductIDx
        End Get
    End Property

    Public ReadOnly Property FeatureId() As Integer
        Get
            Return iFeatureIDx
        End Get
    End Property

    Public Property Login_Session_Key() As String
        Get
            Return sLogin_Session_Key
        End Get
        Set(ByVal Value As String)
            sLogin_Session_Key = Value
        End Set
    End Property

    Public Property Login_User_Key() As String
        Get
            Return sLogin_User_Key
        End Get
        Set(ByVal Value As String)
            sLogin_User_Key = Value
        End Set
    End Property

    ''' <summary>
    ''' The keys default to empty. An empty session key still takes part in lookups by key in
    ''' GardelixLoginMgr.
    ''' </summary>
    Public Sub New(ByVal ProductId As String, ByVal FeatureID As Integer, Optional ByVal Login_Session_Key As String = "", Optional ByVal Login_User_Key As String = "")
        On Error Resume Next
        Call InitVars()
        Call InitVars2()
        sProductIDx = ProductId
        iFeatureIDx = FeatureID
        sLogin_Session_Key = Login_Session_Key
        sLogin_User_Key = Login_User_Key
    End Sub

    Public Sub New()
        On Error Resume Next
        Call InitVars()
        Call InitVars2()
    End Sub

    ''' <summary>
    ''' Logs out and disposes the Hasp object still held, then resets only the status flags and
    ''' messages. The ids and keys are kept, and Login() relies on that.
    ''' </summary>
    Private Sub InitVars()
        On Error Resume Next
        Call LogoutHasp()
        ' LogoutHasp sets bLoggOut to True, so the flags are reset after it, which leaves a
        ' freshly initialised item with IsLogOut False.
        bHaspObject = False
        bLoggIn = False
        bLoggOut = False
        sLastError = ""
        sLastInfo = ""
    End Sub

    ''' <summary>
    ''' Clears the ids, keys, flag and IP. Only the constructors call it, so Login and the login
    ''' attempts keep these values.
    ''' </summary>
    Private Sub InitVars2()
        On Error Resume Next
        sLogin_Session_Key = ""
        sLogin_User_Key = ""
        sProductIDx = ""
        iFeatureIDx = 0
        sLogin_Flag = ""
        sLogin_User_IP = ""
    End Sub

    Public Property LastError() As String
        Get
            Return sLastError
        End Get
        Set(ByVal Value As String)
            sLastError = Value
        End Set
    End Property

    Public Property LastInfo() As String
        Get
            Return sLastInfo
        End Get
        Set(ByVal Value As String)
            sLastInfo = Value
        End Set
    End Property

    Public Property Login_Flag() As String
        Get
            Return sLogin_Flag
        End Get
        Set(ByVal Value As String)
            sLogin_Flag = Value
        End Set
    End Property

    Public Property Login_User_IP() As String
        Get
            Return sLogin_User_IP
        End Get
        Set(ByVal Value As String)
            sLogin_User_IP = Value
        End Set
    End Property
End Class
#End Region

#Region "Class  GardelixLoginMgr"
Public Class GardelixLoginMgr
    ''' <summary>
    ''' Backing store for AL_LOGINS; all list access goes through the synchronized wrapper made in
    ''' New.
    ''' </summary>
    Dim tmpAList As New ArrayList
    Dim AL_LOGINS As ArrayList
    Public Sub New()
        On Error Resume Next
        ' Every single call on the list is locked, but a sequence of calls is not. An index from
        ' GetGardelixLoginItemIndex is only good until the list next changes.
        AL_LOGINS = ArrayList.Synchronized(tmpAList)
    End Sub

    ''' <summary>
    ''' Every item is logged out before the list is emptied, so sessions are closed and Hasp objects
    ''' disposed before their items are dropped.
    ''' </summary>
    Private Sub ClearItems()
        On Error Resume Next
        Dim oSLI As GardelixLoginItem
        Dim iI As Integer
        Dim iC As Integer
        If AL_LOGINS.Count <= 0 Then Exit Sub
        oSLI = New GardelixLoginItem
        iI = 0
        iC = AL_LOGINS.Count - 1
        For iI = 0 To iC
            oSLI = DirectCast(AL_LOGINS(iI), GardelixLoginItem)
            oSLI.Logout()
        Next iI
        oSLI = Nothing
        AL_LOGINS.Clear()
    End Sub

    ''' <summary>
    ''' Returns the index that a search by session key finds after the add, which is the first item
    ''' with that trimmed key. If an earlier item has the same key, for example when two items are
    ''' both added with the default empty key, the second call returns 0 and not the new item's
    ''' index.
    ''' </summary>
    Public Function AddNewGardelixLoginItem(ByVal ProductId As String, ByVal FeatureID As Integer, Optional ByVal Login_Session_Key As String = "", Optional ByVal Login_User_Key As String = "") As Integer
        AddNewGardelixLoginItem = -1
        On Error Resume Next
        AL_LOGINS.Add(New GardelixLoginItem(ProductId, FeatureID, Login_Session_Key, Login_User_Key))
        AddNewGardelixLoginItem = GetGardelixLoginItemIndex(Login_Session_Key)
    End Function

    Public Function GetGardelixLoginItem(ByVal iIndex As Integer) As GardelixLoginItem
        On Error Resume Next
        ' Returns Nothing for a negative index or for one at or past the count. For example, index
        ' 3 with three items returns Nothing.
        If iIndex < 0 Or AL_LOGINS.Count <= 0 Then GoTo ErrX
        If iIndex < AL_LOGINS.Count Then
            Return DirectCast(AL_LOGINS(iIndex), GardelixLoginItem)
        Else
            GoTo ErrX
        End If
ErrX:
        GetGardelixLoginItem = Nothing
    End Function

    ''' <summary>
    ''' Uses the same search as GetGardelixLoginItemIndex but returns the item itself, or Nothing
    ''' when no trimmed key matches.
    ''' </summary>
    Public Function GetGardelixLoginItem(ByVal Login_Session_Key As String) As GardelixLoginItem
        On Error Resume Next
        Dim oSLI As GardelixLoginItem
        Dim iI As Integer
        Dim iC As Integer
        Dim iIndex As Integer
        iI = 0 : iIndex = -1 : iC = 0
        If AL_LOGINS.Count <= 0 Then GoTo ErrX
        oSLI = New GardelixLoginItem
        iI = 0 : iC = AL_LOGINS.Count - 1
        For iI = 0 To iC
            oSLI = DirectCast(AL_LOGINS(iI), GardelixLoginItem)
            ' Both keys are trimmed, so " s1 " and "s1" match; the first match wins.
            If oSLI.Login_Session_Key.Trim = Login_Session_Key.Trim Then
                iIndex = iI
                Exit For
            End If
        Next iI
        oSLI = Nothing
        If iIndex < 0 Or AL_LOGINS.Count <= 0 Then GoTo ErrX
        If iIndex < AL_LOGINS.Count Then
            Return DirectCast(AL_LOGINS(iIndex), GardelixLoginItem)
        Else
            GoTo ErrX
        End If
ErrX:
        GetGardelixLoginItem = Nothing
    End Function

    Public Sub ClearLoginItems()
        On Error Resume Next
        Call ClearItems()
    End Sub

    ''' <summary>
    ''' Re-runs the login of an existing item found by its session key; an unknown key does nothing.
    ''' The item's Login() first logs out any current Hasp object and reports failure only through
    ''' the item's LastError.
    ''' </summary>
    Public Sub LogIn(ByVal Login_Session_Key As String)
        On Error Resume Next
        Dim sLI As New GardelixLoginItem
        Dim iIndex As Integer = -1
        iIndex = GetGardelixLoginItemIndex(Login_Session_Key)
        If iIndex = -1 Then GoTo done
        sLI = DirectCast(AL_LOGINS(iIndex), GardelixLoginItem)
        If sLI IsNot Nothing Then
            sLI.Login()
        End If
done:
        sLI = Nothing
    End Sub

    ''' <summary>
    ''' Like LogOut, this logs the item out, which also disposes the Hasp object of a failed login,
    ''' and drops it from the list.
    ''' </summary>
    Public Sub RemoveLoginItem(ByVal Login_Session_Key As String)
        ' This method has no On Error handler, so an exception from the lookup or the removal
        ' reaches the caller.
        Dim sLI As New GardelixLoginItem
        Dim iIndex As Integer = -1
        iIndex = GetGardelixLoginItemIndex(Login_Session_Key)
        If iIndex = -1 Then GoTo done
        sLI = DirectCast(AL_LOGINS(iIndex), GardelixLoginItem)
        If sLI IsNot Nothing Then
            sLI.Logout()
        End If
        AL_LOGINS.RemoveAt(iIndex)
done:
        sLI = Nothing
    End Sub

    ''' <summary>
    ''' Does the same as RemoveLoginItem: it logs the item out and removes it, so a logged-out
    ''' session can no longer be found by key. With no On Error handler, exceptions reach the
    ''' caller.
    ''' </summary>
    Public Sub LogOut(ByVal Login_Session_Key As String)
        Dim sLI As New GardelixLoginItem
        Dim iIndex As Integer = -1
        iIndex = GetGardelixLoginItemIndex(Login_Session_Key)
        If iIndex = -1 Then GoTo done
        sLI = DirectCast(AL_LOGINS(iIndex), GardelixLoginItem)
        If sLI IsNot Nothing Then
            sLI.Logout()
        End If
        AL_LOGINS.RemoveAt(iIndex)
done:
        sLI = Nothing
    End Sub

    ''' <summary>
    ''' A linear search that returns the index of the first item whose trimmed session key equals
    ''' the trimmed argument. It returns -1 when the list is empty or nothing matches.
    ''' </summary>
    Public Function GetGardelixLoginItemIndex(ByVal Login_Session_Key As String) As Integer
        On Error Resume Next
        Dim oSLI As GardelixLoginItem
        Dim iI As Integer = 0
        Dim iC As Integer = 0
        Dim iIndex As Integer = -1
        If AL_LOGINS.Count <= 0 Then GoTo done
        oSLI = New GardelixLoginItem
        iI = 0 : iC = AL_LOGINS.Count - 1
        For iI = 0 To iC
            oSLI = DirectCast(AL_LOGINS(iI), GardelixLoginItem)
            If oSLI.Login_Session_Key.Trim = Login_Session_Key.Trim Then
                iIndex = iI
                Exit For
            End If
        Next iI
        oSLI = Nothing
done:
        GetGardelixLoginItemIndex = iIndex
    End Function

    ''' <summary>
    ''' Counts only items whose login succeeded, unlike LoginItemsCount, which counts every item.
    ''' </summary>
    Public ReadOnly Property LoginCount() As Integer
        Get
            On Error Resume Next
            Dim iC As Integer = 0
            iC = GetLoginCount()
            Return iC
        End Get
    End Property

    Public ReadOnly Property LoginItemsCount() As Integer
        Get
            On Error Resume Next
            Dim iC As Integer = 0
            If AL_LOGINS.Count <= 0 Then GoTo done
            iC = AL_LOGINS.Count
done:
            Return iC
        End Get
    End Property

    ''' <summary>
    ''' Walks the whole list on each call. An item counts while IsLogIn is True, that is, after a
    ''' successful login and before its logout.
    ''' </summary>
    Private Function GetLoginCount() As Integer
        On Error Resume Next
        Dim iCnt As Integer = 0
        Dim oSLI As GardelixLoginItem
        Dim iI As Integer = 0
        Dim iC As Integer = 0
        If AL_LOGINS.Count <= 0 Then Return 0
        oSLI = New GardelixLoginItem
        iI = 0 : iC = AL_LOGINS.Count - 1
        For iI = 0 To iC
            oSLI = DirectCast(AL_LOGINS(iI), GardelixLoginItem)
            If oSLI.IsLogIn = True Then
                iCnt = iCnt + 1
            End If
        Next iI
        oSLI = Nothing
        Return iCnt
    End Function

    Public Function LoginItemIndex(ByVal Login_Session_Key As String) As Integer
        Dim iIx As Integer = -1
        On Error Resume Next
        iIx = GetGardelixLoginItemIndex(Login_Session_Key)
        Return iIx
    End Function

    ''' <summary>
    ''' Clears the caller's list, adds a header row, then adds one row per logged-in item with
    ''' fields joined by "~" in the header's order. An item with user key "u1", session "s1", empty
    ''' IP and flag, product "p" and feature 5 gives "u1~s1~~~p~5". The header is added even when no
    ''' item is logged in.
    ''' </summary>
    Public Sub GetLoginArrayList(ByRef oAl_Logins As ArrayList)
        On Error Resume Next
        Dim sL As String = ""
        Dim sD As String = "~"
        Dim oSLI As GardelixLoginItem
        Dim iI As Integer = 0
        Dim iC As Integer = 0
        oAl_Logins.Clear()
        sL = "LoginUserKey" & sD & "LoginSessionKey" & sD & "LoginUserIP" & sD & "LoginFlag" & sD & "ProductID" & sD & "FeatureID"
        oAl_Logins.Add(sL)
        If AL_LOGINS.Count <= 0 Then Exit Sub
        oSLI = New GardelixLoginItem
        iI = 0 : iC = AL_LOGINS.Count - 1
        For iI = 0 To iC
            oSLI = DirectCast(AL_LOGINS(iI), GardelixLoginItem)
            If oSLI.IsLogIn = True Then
                sL = oSLI.Login_User_Key & sD & oSLI.Login_Session_Key & sD & oSLI.Login_User_IP & sD & oSLI.Login_Flag & sD & oSLI.ProductId & sD & oSLI.FeatureId
                oAl_Logins.Add(sL)
            End If
        Next iI
        oSLI = Nothing
    End Sub

End Class
#End Region
