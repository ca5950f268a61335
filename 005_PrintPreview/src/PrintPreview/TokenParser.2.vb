Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj
Imports System.Windows.Forms
Imports C1.C1Report
Imports C1.Win.C1Report

Namespace PrintPreview
	Partial Friend NotInheritable Class TokenParser
		Implements IDisposable

		' Stands for a hidden string: the text is made from the numbers that name it.
		Friend Shared Function DecodeCachedString(ByVal key As Integer, ByVal id As Integer, ByVal text As Object) As String
			Return "s" & (id Xor key)
		End Function

	End Class
End Namespace
