Imports AAUP_DataAccess

''' <summary>
''' Reads the game's log for a player's kicks and looks up a solution for each.
''' </summary>
Public Class BLArmyOpsLog

    ''' <summary>
    ''' The lines of System\ArmyOps.log that hold the search phrase and the player's name.
    ''' </summary>
    Public Function Search(ByVal gameLocation As String, ByVal username As String, ByVal phrase As String) As ArrayList
        Dim found As New ArrayList

        For Each line As String In New BLReadFile().read(gameLocation, "System\ArmyOps.log")
            If line.IndexOf(phrase, StringComparison.OrdinalIgnoreCase) >= 0 AndAlso line.Contains(username) Then
                found.Add(line)
            End If
        Next

        Return found
    End Function

    ''' <summary>
    ''' One solution for each kick message, at the same index: that of the first known kick whose
    ''' message the line holds.
    ''' </summary>
    Public Function SearchKickSolution(ByVal kickMessages As ArrayList) As ArrayList
        Dim kicks As DataView = New DAMain().GetPunkBusterKicks()
        Dim solutions As New ArrayList

        For Each kickMessage As String In kickMessages
            Dim solution As String = "No solution is known for this kick."
            For i As Integer = 0 To kicks.Count - 1
                If kickMessage.IndexOf(Convert.ToString(kicks(i)("message")), StringComparison.OrdinalIgnoreCase) >= 0 Then
                    solution = Convert.ToString(kicks(i)("solution"))
                    Exit For
                End If
            Next
            solutions.Add(solution)
        Next

        Return solutions
    End Function

End Class
