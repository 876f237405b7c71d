' Assembly attributes of the ADODB stand-in: ADOX reads the SQLite connection behind a Connection.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ADOX")>
