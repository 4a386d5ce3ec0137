' The outside tag manager: tells a tag that is new from one already seen within the rescan time.
Namespace RenleTro.CabineTrack.Syritec

    Public Class TagManager
        ''' <summary>When each tag was last accepted as new.</summary>
        Private ReadOnly mAccepted As New Dictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>How long, in ms, an accepted tag counts as already seen.</summary>
        Public Property Remove_TimeOut As Integer

        ''' <param name="ManagerId">Not used by this manager.</param>
        ''' <param name="RemoveTimeOut">Sets Remove_TimeOut.</param>
        ''' <param name="PurgeInterval">Not used by this manager.</param>
        ''' <param name="PurgeAge">Not used by this manager.</param>
        Public Sub New(ByVal ManagerId As Integer, ByVal RemoveTimeOut As Integer, ByVal PurgeInterval As Integer, ByVal PurgeAge As Integer)
            Remove_TimeOut = RemoveTimeOut
        End Sub

        ''' <summary>
        ''' Returns 0 for a tag that is new, or whose last acceptance is Remove_TimeOut ms or more
        ''' ago, and keeps it; returns 1 for a tag accepted less than Remove_TimeOut ms ago.
        ''' </summary>
        Public Function AddTag(ByVal epcHex As String) As Integer
            Dim now As DateTime = DateTime.UtcNow
            Dim acceptedAt As DateTime
            If mAccepted.TryGetValue(epcHex, acceptedAt) AndAlso (now - acceptedAt).TotalMilliseconds < Remove_TimeOut Then
                Return 1
            End If
            mAccepted(epcHex) = now
            Return 0
        End Function
    End Class

End Namespace
