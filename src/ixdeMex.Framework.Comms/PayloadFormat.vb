''' <summary>
''' Byte-sized payload encodings, numbered from 0 (UnEncrypted) to 3 (GZip).
''' </summary>
Public Enum PayloadFormat As Byte
	UnEncrypted
	Encrypted
	CustomBinary
	GZip
End Enum
