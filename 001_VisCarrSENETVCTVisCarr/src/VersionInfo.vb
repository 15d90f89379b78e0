' Holds version, release and company strings as compile-time constants, which the assembly
' attributes read for the built file's metadata.
Imports System.Runtime.InteropServices

<ComVisible(true)>
<Guid("F04F8499-0720-40E5-BC7E-247462A22DFF")>
<ProgId("VCTVisCarr.VersionInfo")>
Public Class VersionInfo
   Public Const Comments As String = ""
   Public Const CompanyName As String = "Northwind"
   Public Const InternalName As String = "-"
   Public Const LegalCopyright As String = "Copyright (C) Northwind Ltd 1993-2025"
   Public Const OriginalFilename As String = "-"
   Public Const SAP_Hint As String = "-"
   Public Const Build_No As String = "2279391"
   Public Const SAPPC_RELEASE_NO As String = "8000"
   Public Const SAPPC_RELEASE As String = "800"
   Public Const SAPPC_VERSION_SEP As String = "."
   Public Const SAPPC_VERSION_SEPTEXT As String = " "
   Public Const SAPPC_RELEASE_TEXT As String = "Final Release - 64bit"
   Public Const SAPPC_PATCH_LEVEL_STR As String = "1"
   Public Const SAPPC_PATCH_NO_STR As String = "14"

   Public Structure product
      ''' <summary>
      ''' Gives "8000.1.14", the release number, patch level and patch number joined by dots; it
      ''' must stay constant to serve as an attribute argument.
      ''' </summary>
      Public Const FileVersion As String = "8000.1" & "." & "14"
      Public Const ProductVersion As String = "800 Final Release - 64bit"
      ''' <summary>
      ''' A Visual Basic structure needs at least one instance field.
      ''' </summary>
      Private unused As Byte
   End Structure


End Class
