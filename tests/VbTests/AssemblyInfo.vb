' The libraries keep their settings in shared members (Ini's file, Reg.RootKey, Helper.MyLang).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
