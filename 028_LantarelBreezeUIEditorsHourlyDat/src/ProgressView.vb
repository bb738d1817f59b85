Option Explicit On 
Option Strict On

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Lantarel.Breeze.UI.Editors.HourlyData

	Partial Friend Class ProgressView

		''' <summary>
		''' Creates the bar and label, so set their values only after this.
		''' </summary>
		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

		End Sub

	End Class

End Namespace
