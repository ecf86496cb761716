' The program's name, which 005 and 002 read as the file description (pstrMyName).
<Assembly: System.Reflection.AssemblyTitle("Hidemarnet Explorer with FTPS")>
