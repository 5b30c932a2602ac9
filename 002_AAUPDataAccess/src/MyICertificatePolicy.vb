' Accepts a server certificate only when certificateProblem is zero, so any reported problem
' rejects the connection.
Imports System.Net
Imports System.Security.Cryptography.X509Certificates

Public Class MyICertificatePolicy
    Implements ICertificatePolicy

    Public Function CheckValidationResult(ByVal srvPoint As ServicePoint, ByVal certificate As X509Certificate, ByVal request As WebRequest, ByVal certificateProblem As Integer) As Boolean Implements ICertificatePolicy.CheckValidationResult
        Return certificateProblem = 0
    End Function

End Class
