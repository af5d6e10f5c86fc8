Partial Class frmIntro
	''' <summary>
	''' Controls exist only after InitializeComponent, and Main then fills their %1 placeholders.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
End Class
