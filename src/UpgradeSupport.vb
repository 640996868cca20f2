' Keeps a single PowerPoint Global object shared across the program.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Office.Interop

Module UpgradeSupport

  ''' <summary>
  ''' One shared PowerPoint Global instance, created on first use of this module.
  ''' </summary>
  Friend PowerPointGlobal_definst As New Microsoft.Office.Interop.PowerPoint.Global

End Module
