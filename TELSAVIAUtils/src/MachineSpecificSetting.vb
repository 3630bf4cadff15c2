Imports System
Imports System.Windows.Forms
Public NotInheritable Class MachineSpecificSetting

	Public Sub New()
	End Sub
	Private Shared _uniqueIdentifier As String = String.Empty
	Public Shared ReadOnly Property UniqueIdentifier() As String
		Get
			' Clearing the cached value makes every read recompute the identifier, so it reflects
			' the session the code is running in at that moment.
			SyncLock GetType(MachineSpecificSetting)
				_uniqueIdentifier = String.Empty
				GetIdentifier()
				Return _uniqueIdentifier
			End SyncLock
		End Get
	End Property

	Private Shared Sub GetIdentifier()
		If _uniqueIdentifier = String.Empty Then
			'Check if app is running in TS or on the PC
			If SystemInformation.TerminalServerSession Then
				Dim clientName As String = Environment.ExpandEnvironmentVariables("%ClientName%")
				If clientName IsNot Nothing Then
					'If the app is run on the PC, we do not get the client value returned this way. Instead the literal %ClientName% is returned.
					If clientName.Contains("%") Then
						_uniqueIdentifier = Environment.MachineName.Trim().ToLower()
					Else
						_uniqueIdentifier = clientName.Trim().ToLower()
					End If
				Else
					_uniqueIdentifier = clientName.Trim().ToLower()
				End If
			Else
				' Trimming and lowercasing give the same workstation the same key whatever casing
				' the system reports.
				_uniqueIdentifier = Environment.MachineName.Trim().ToLower()
			End If
		End If
	End Sub
End Class
