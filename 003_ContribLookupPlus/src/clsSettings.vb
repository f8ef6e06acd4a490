' Keeps three user settings in shared fields, loaded from and saved to a per-user registry key;
' Load must run before Save, because Save writes through the key that Load opens.
Imports Microsoft.Win32

Public Class clsSettings
	Private Shared regKey As RegistryKey

	Private Const cVerifiedAsDefault As String = "VerifiedAsDefault"
	Private Const cWinWidth As String = "WinWidth"
	Private Const cWinHeight As String = "WinHeight"
	Private Const cInstalledPath As String = "InstalledPath"
	Private Const cInstallVersion As String = "InstallVersion"

	Public Shared VerifiedAsDefault As Boolean
	Public Shared winWidth As Integer
	Public Shared winHeight As Int16

	Public Shared Sub Load()

		' CreateSubKey opens the key or creates it on first run, so the defaults below apply
		' whenever a value is missing.
		regKey = Registry.CurrentUser.CreateSubKey("Software\PellaRa\ContribLookupPlus2")
		With regKey
			VerifiedAsDefault = .GetValue(cVerifiedAsDefault, "True")
			winWidth = .GetValue(cWinWidth, 1160)
			winHeight = .GetValue(cWinHeight, 650)
		End With

	End Sub

	Public Shared Sub Save()
		With regKey
			.SetValue(cVerifiedAsDefault, VerifiedAsDefault.ToString, RegistryValueKind.String)
			.SetValue(cWinWidth, winWidth, RegistryValueKind.DWord)
			.SetValue(cWinHeight, winHeight, RegistryValueKind.DWord)
			' Save also records the install folder and version, which Load does not read back.
			.SetValue(cInstalledPath, My.Application.Info.DirectoryPath, RegistryValueKind.String)
			.SetValue(cInstallVersion, My.Application.Info.Version.ToString, RegistryValueKind.String)
		End With

	End Sub
End Class
