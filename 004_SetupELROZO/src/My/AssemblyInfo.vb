' The title of the message boxes (My.Application.Info.Description).
<Assembly: System.Reflection.AssemblyDescription("WEB整形モジュールの登録 and 抹消")>
