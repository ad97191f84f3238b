-- Record forms' help: the default help object that the data control and the field controls
-- open for an entity without a help object of its own. Per-user toolbar layouts go to UserValues (00_core.sql).

INSERT INTO RepositoryObjects (Name, FileName, Description, IsBinary, Content) VALUES
  ('Zallevia Shell.Zallevia Help', 'ZalleviaHelp.htm', 'Help for the record forms', 0,
   '<html><head><title>Zallevia Help</title></head><body><h1>Record forms</h1><p>The toolbar on top of a record form saves the record (Ctrl+S), saves and closes it (Ctrl+Shift+S), saves it and starts a new one (Ctrl+N), finds another record (Ctrl+F) and shows its history, changes and dependencies. Shift+F1 in a field shows help on that field.</p></body></html>')
GO
