Namespace CGCFv2
''' <summary>
'''   Base Message Types Vailable to CGCFv2
''' </summary>
''' <remarks></remarks>
Public Enum MessageType As Byte
  Undefined
  FunctionCall_ClientToServer  'the following message is an instruction to call a function
  MethodCall_ClientToServer    'the following message is an instruction to remote control the server
  FunctionReply_ServerToClient 'the following message is a reply object from the server
  Event_ServerToClient         'the following is a reply over an existing connection.
  Event_ClientToServer         'the client is sending the server an event (for the server to proccess)
End Enum

''' <summary>
'''   Gives information on how to treat the payload date.
''' </summary>
''' <remarks></remarks>
Public Enum PayloadFormat As Byte
  UnEncryptedXML
  EncryptedXML 'Data can be encrypted, the settign of "encrypted" will leave this to the organization 
  CustomBinary
  GZip
End Enum
End Namespace
