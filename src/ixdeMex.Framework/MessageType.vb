Public Enum MessageType
  Undefined                      = 0
  FunctionCall_ClientToServer    = 1 'the following message is an instruction to call a function
  MethodCall_ClientToServer      = 2 'the following message is an instruction to remote control the server
  FunctionReply_ServerToClient   = 3 'the following message is a reply object from the server
  Event_ServerToClient           = 4 'the following is a reply over an existing connection.  
End Enum
