' Reads the VBAWarnings registry setting through Excel2016Registry and passes only when the key
' exists and its value is exactly 2. A missing key or any other value fails.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_3_5
    Inherits AbstractSpreadsheetVerifier

    Protected Overrides Function VerifyInner() As Boolean

        Dim regInfo As RegistoryInfo(Of Integer) = Excel2016Registry(Of Integer).VBAWarnings.GetRegistoryInfo()

        If (Not regInfo.HasKey) Then

            Return False

        End If

        If (regInfo.Value <> 2) Then

            Return False

        End If

        Return True

    End Function

End Class
