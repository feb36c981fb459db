Imports System.Reflection
Imports System.Runtime.InteropServices

' Información general sobre un ensamblado se controla mediante el siguiente 
' conjunto de atributos. Cambie estos atributos para modificar la información
' asociada a un ensamblado.

' Revisar los valores de los atributos del ensamblado

<Assembly: AssemblyTitle("BrinoVia")> 
<Assembly: AssemblyDescription("Este es un componente que se basa en la clase TextBox del system.windows")> 
<Assembly: AssemblyCompany("Fabrikam")> 
<Assembly: AssemblyProduct("BrinoVia")> 
<Assembly: AssemblyCopyright("Fabrikam-2005")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: CLSCompliant(False)> 
'Si este proyecto se expone a COM, el siguiente GUID se utilizará como identificador
'de typelib
<Assembly: Guid("1229322A-0517-48E7-8CE6-E0001CDD1340")> 

'La información de la versión de un ensamblado está formada por los cuatro valores siguientes:
'
'      Versión principal
'      Versión secundaria 
'      Número de compilación
'      Revisión
'
'Puede especificar todos los valores o utilizar los valores predeterminados en Revisión y Número de compilación
'utilizando el carácter *, como se muestra a continuación:

<Assembly: AssemblyVersion("1.0.*")> 
