Imports System

<Assembly: CLSCompliant(False)> 
