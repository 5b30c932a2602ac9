Imports System.IO

''' <summary>
''' The install folder of a game, from the Folder value of the game's key; gameLocation always
''' ends in a separator, as BLRepairInstallation's path arithmetic expects, and is "" when the
''' game is not installed.
''' </summary>
Public Class BLDetermineLocation

    Public gameLocation As String = ""
    Private _game As String

    Sub New(ByVal game As String)
        _game = game
        getLocation()
    End Sub

    Public Function getLocation() As String
        gameLocation = Convert.ToString(My.Computer.Registry.GetValue(BLMain.GameKey(), "Folder", ""))

        If gameLocation <> "" AndAlso Not gameLocation.EndsWith(Path.DirectorySeparatorChar) Then
            gameLocation &= Path.DirectorySeparatorChar
        End If

        Return gameLocation
    End Function

End Class
