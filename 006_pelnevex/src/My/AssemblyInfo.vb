' The program's name, which 005 reads as the file description of the assembly holding clsSystem.
<Assembly: System.Reflection.AssemblyTitle("Hidemarnet Explorer with FTPS")>
