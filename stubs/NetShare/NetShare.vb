' Stand-in for Devices.NetShare, the Windows network share calls (netapi32 NetShareAdd,
' NetShareDel, NetShareGetInfo) that 022 MSiTunes uses to publish the sync folder. There are no
' Windows shares here: the shares live in a table of this process, keyed by server and share
' name. Return codes are the netapi32 ones (0 = success).
Namespace Global.Devices

    Public Class NetShare

        Public Enum ShareType As Integer
            STYPE_DISKTREE = 0
        End Enum

        Public Enum ShareAccess As Integer
            ACCESS_ALL = &H7F
        End Enum

        Public Structure ShareInfo
            Public Name As String
            Public Type As ShareType
            Public Remark As String
            Public Permissions As ShareAccess
            Public MaxUsers As Integer
            Public Path As String
            Public Password As String
        End Structure

        Private Const NERR_UnknownDevDir As Integer = 2116
        Private Const NERR_DuplicateShare As Integer = 2118
        Private Const NERR_NetNameNotFound As Integer = 2310

        Private Shared ReadOnly _Shares As New Dictionary(Of String, ShareInfo)(StringComparer.OrdinalIgnoreCase)

        Private Shared Function Key(ByVal Server As String, ByVal Name As String) As String
            Return If(Server, "") & "\" & Name
        End Function

        ''' <summary>Path of the share, or Nothing when there is no share of that name.</summary>
        Public Shared Function ShareExist(ByVal Server As String, ByVal Name As String) As String
            SyncLock _Shares
                Dim info As ShareInfo
                If _Shares.TryGetValue(Key(Server, Name), info) Then Return info.Path
            End SyncLock
            Return Nothing
        End Function

        Public Shared Function AddShare(ByVal Server As String, ByVal Info As ShareInfo) As Integer
            If Not System.IO.Directory.Exists(Info.Path) Then Return NERR_UnknownDevDir
            SyncLock _Shares
                If _Shares.ContainsKey(Key(Server, Info.Name)) Then Return NERR_DuplicateShare
                _Shares.Add(Key(Server, Info.Name), Info)
            End SyncLock
            Return 0
        End Function

        Public Shared Function DeleteShare(ByVal Server As String, ByVal Name As String) As Integer
            SyncLock _Shares
                If Not _Shares.Remove(Key(Server, Name)) Then Return NERR_NetNameNotFound
            End SyncLock
            Return 0
        End Function

    End Class

End Namespace
