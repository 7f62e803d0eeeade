' Holds shared helpers: a 16 by 16 size and one lazily created resource manager.
Imports EvteVik.EvteVik
Imports MelneNorResources.MelneNorResourceManager

Friend Class clsGlobal

	Public Shared Size16 As New System.Drawing.Size(16, 16)
	
	Private Shared _RmI As MelneNorResources.MelneNorResourceManager = Nothing
	Shared ReadOnly Property RmI As MelneNorResources.MelneNorResourceManager
		Get
			' Created on the first read of RmI and then reused by every caller.
			If _RmI Is Nothing Then
				_RmI = New MelneNorResources.MelneNorResourceManager(AsmName & ".Resources", ResDir, False)
			End If
			Return _RmI
		End Get
	End Property
	
End Class
