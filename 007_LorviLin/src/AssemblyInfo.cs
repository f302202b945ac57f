using System;
using System.Reflection;
using System.Runtime.InteropServices;

// Les informations générales relatives à un assembly dépendent de l'ensemble d'attributs suivant. Modifiez les valeurs
// de ces attributs pour modifier les informations associées à un assembly.
[assembly: AssemblyTitle("LorviLinDiagnosticService")]
[assembly: AssemblyDescription("LorviLinDiagnosticToolDescription")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("LorviLin SAS")]
[assembly: AssemblyProduct("LorviLin Diagnostic")]
[assembly: AssemblyCopyright("Copyright © LorviLin 2021")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]

// L'affectation de la valeur false à ComVisible rend les types invisibles dans cet assembly
//  aux composants COM. Si vous devez accéder à un type dans cet assembly à partir de
// COM, affectez la valeur true à l'attribut ComVisible sur ce type.
[assembly: ComVisible(false)]

// Le GUID suivant est pour l'ID de la typelib si ce projet est exposé à COM
[assembly: Guid("1b37e949-2c25-4c90-9722-6d59c6fae557")]
