Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop
Friend Module UpgradeSupport
	
	''' <summary>
	''' One shared PowerPoint Global instance, created on first use of this module.
	''' </summary>
	Friend PowerPointGlobal_definst As New PowerPoint.Global
	
End Module
