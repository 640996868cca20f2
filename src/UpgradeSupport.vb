' Keeps a single PowerPoint Global object shared across the program.
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Office.Interop

Module UpgradeSupport

  Friend PowerPointGlobal_definst As New Microsoft.Office.Interop.PowerPoint.Global

End Module
