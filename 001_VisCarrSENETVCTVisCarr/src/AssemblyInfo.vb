Imports System.Reflection

<Assembly: AssemblyConfiguration("")> 
<Assembly: AssemblyCompany(VisCarrSE_NET.VCTVisCarr.VersionInfo.CompanyName)> 
<Assembly: AssemblyCopyright(VisCarrSE_NET.VCTVisCarr.VersionInfo.LegalCopyright)> 
<Assembly: AssemblyTrademark(VisCarrSE_NET.VCTVisCarr.VersionInfo.LegalCopyright)> 
<Assembly: AssemblyCulture("")> 
<Assembly: CLSCompliant(True)> 
<Assembly: AssemblyVersion("8000.1.14.8000")> 
<Assembly: AssemblyFileVersion(VisCarrSE_NET.VCTVisCarr.VersionInfo.product.FileVersion)>
