Namespace DesignerSupport
	Partial Class TabPanel
		Inherits System.Windows.Forms.Panel

	End Class
End Namespace
