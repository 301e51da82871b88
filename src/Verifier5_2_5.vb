' Passes when the theme file given by SettingsWorker5_2_5.GetThemeFileInfo exists on disk and the
' workbook's colour theme and font theme both match.
Imports Zalrovan.Mos.Mos2016.Core
Imports System.IO

Public Class Verifier5_2_5
	Inherits AbstractSpreadsheetVerifier

	Protected Overrides Function VerifyInner() As Boolean

		Dim themeFileInfo As FileInfo = SettingsWorker5_2_5.GetThemeFileInfo()

		If Not themeFileInfo.Exists() Then Return False
		If Not IsSameWorkBookColorTheme(False) Then Return False
		If Not IsSameWorkBookFontTheme() Then Return False

		Return True
	End Function

End Class
