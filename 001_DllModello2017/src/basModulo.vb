' Shared state for the printing class: the open ADO connection, template folder and connection
' string.
Imports ADODB

Module basModulo
  Public Base As Connection
  Public PathModelli As String
  Public ConnessioneVista As String
End Module
