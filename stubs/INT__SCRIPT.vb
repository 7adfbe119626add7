' Stand-in for the ERP host's framework: its script engine, which the entity only hands on.
Public Interface INT__SCRIPT
End Interface
