Imports System.Reflection
Imports System.Runtime.InteropServices

' Die Einstellung ComVisible für FALSE macht die Typen dieser Assembly für COM-Komponenten  
' unsichtbar. Falls ein Zugriff auf einen Typ in dieser Assembly von 
' COM erforderlich ist, wird empfohlen, dafür das ComVisible-Attribut auf TRUE festzulegen.
<Assembly: ComVisible(True)>
