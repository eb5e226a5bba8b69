' The test classes run one after another: some open SQLite directly while the OleDb stand-in
' registers its SQLite functions, and the login tests share one running site.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
