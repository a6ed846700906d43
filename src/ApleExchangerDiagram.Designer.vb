Option Strict Off
Option Explicit On

Partial Public Class ApleExchangerDiagram
	Inherits System.Windows.Controls.UserControl
	
End Class
