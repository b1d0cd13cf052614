Namespace CGCFv2
''' <summary>
'''   Basic Interface for CGCFv2
'''   If you implement this ToBytes() and use the default deserialized.
'''   Otherwise, both functions need to be used.
''' </summary>
''' <remarks></remarks>
Public Interface ICustomSerializableDTO

  ''' <summary>
  '''   gets the idex of the object as bytes.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Function ToBytes() As Byte()

End Interface
End Namespace
