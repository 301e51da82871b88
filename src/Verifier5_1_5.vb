' Passes only when the VBAWarnings setting read through Excel2016Registry holds the value 3.
Imports Zalrovan.Mos.Mos2016.Core

Imports ClosedXML

Public Class Verifier5_1_5
	Inherits AbstractSpreadsheetVerifier

	Protected Overrides Function VerifyInner() As Boolean
		Dim regInfo As RegistoryInfo(Of Integer) = Excel2016Registry(Of Integer).VBAWarnings.GetRegistoryInfo()
		If regInfo.Value <> 3 Then Return False
		Return True
	End Function

End Class
