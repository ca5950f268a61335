Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj
Imports System.Windows.Forms
Imports C1.C1Report
Imports C1.Win.C1Report

Namespace PrintPreview
	Partial Friend NotInheritable Class TokenParser
		Implements IDisposable

	End Class
End Namespace
