' Gives callers the form's treeView member, typed as a CheckableTreeView, through a single
' accessor.
Namespace PrintPreview
Partial Friend NotInheritable Class CodeTreeForm
    Inherits Form
#Region "Windows Form Designer generated code "
	Friend Function DataSource() As CheckableTreeView
		Return treeView
	End Function
#End Region 
End Class
End Namespace
